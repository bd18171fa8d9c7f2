Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports Newtonsoft.Json

Namespace modWebServices.wsImg
    
    ''' <summary>
    ''' Proxy for the SOAP service. Each operation has a blocking call and an Async pair whose
    ''' result arrives through the matching Completed event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ZentanixWsdlBinding", [Namespace]:="http://zentanix.com.ar/wsdl")>  _
    Public Class ZentanixWsdl
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Private subirArchivoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private obtenerArchivoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private subirImagenOperationCompleted As System.Threading.SendOrPostCallback
        
        Private obtenerImagenOperationCompleted As System.Threading.SendOrPostCallback
        
        Private obtenerImagenRealOperationCompleted As System.Threading.SendOrPostCallback
        
        Private eliminarArchivoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False means the credential choice came from the constructor's local-endpoint rule, so
        ''' the Url setter may still undo it. True means the caller set UseDefaultCredentials
        ''' through this class, or the endpoint was not local at construction.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint from settings is parsed here through IsLocalFileSystemWebService. A
        ''' non-empty relative or malformed value therefore makes construction itself throw
        ''' UriFormatException.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The endpoint comes from application settings. Assigning it goes through the
            ' shadowing Url setter below.
            Me.Url = Global.My.MySettings.Default.modWebServices_wsImg_ZentanixWsdl
            ' Example: a settings URL for localhost on port 8080 takes this branch, turning
            ' default credentials on with the flag left false. A remote host takes the Else
            ' branch, and UseDefaultCredentials keeps whatever the base class starts with.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through the shadowing property also sets
                ' useDefaultCredentialsSetExplicitly to true, so the next line must come after it
                ' to clear that flag again.
                Me.UseDefaultCredentials = true
                ' Left false so that a later Url change away from the local host can turn default
                ' credentials off again.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the flag is set, so later Url changes never touch
                ' UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows is not an override. Code that holds this proxy in a variable typed as
        ''' SoapHttpClientProtocol sets the base Url directly and skips the credential check below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Compares the current MyBase.Url with the incoming value, so this check must run
                ' before the assignment below. Default credentials are dropped only when moving
                ' from a local URL to a non-local one, and only if the caller never set them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Example: built for localhost on port 8080, so credentials are on and the
                    ' flag is false; setting Url to a remote host turns them off here. Setting Url
                    ' back to localhost does not turn them on again, because nothing in this
                    ' setter ever sets them to true.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The assignment reaches the base property, which the blocking and Async calls use
                ' as their endpoint. Calls already started keep the endpoint they began with.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' As with Url, a caller using a variable typed as the base class reaches
        ''' MyBase.UseDefaultCredentials directly, and the explicit-choice flag stays unchanged.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Marks the choice as the caller's, so the Url setter will no longer override it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each event is raised only from its On...OperationCompleted method, and only after the
        ''' matching Async call completes. The blocking methods never raise these events.
        ''' </summary>
        Public Event subirArchivoCompleted As subirArchivoCompletedEventHandler
        
        Public Event obtenerArchivoCompleted As obtenerArchivoCompletedEventHandler
        
        Public Event subirImagenCompleted As subirImagenCompletedEventHandler
        
        Public Event obtenerImagenCompleted As obtenerImagenCompletedEventHandler
        
        Public Event obtenerImagenRealCompleted As obtenerImagenRealCompletedEventHandler
        
        Public Event eliminarArchivoCompleted As eliminarArchivoCompletedEventHandler
        
        ''' <summary>
        ''' RPC style with SOAP encoding. Arguments go out as elements named after the parameters,
        ''' password included, in the message body. The reply value is read from the element named
        ''' return.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#subirArchivo", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function subirArchivo(ByVal password As String, ByVal archivo As imagen) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Invoke finds the proxy method by this name, so the string must match the name of the
            ' attributed method. The reply's first element is the return value.
            Dim results() As Object = Me.Invoke("subirArchivo", New Object() {password, archivo})
            ' With Option Strict Off the cast is late-bound. A reply whose return element is nil
            ' gives Nothing here instead of throwing.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState. Such a call cannot be singled out later through CancelAsync
        ''' with a distinct token.
        ''' </summary>
        Public Overloads Sub subirArchivoAsync(ByVal password As String, ByVal archivo As imagen)
            Me.subirArchivoAsync(password, archivo, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState is handed back unchanged in the completed event args. Passing a distinct
        ''' object per call is what lets CancelAsync target one call.
        ''' </summary>
        Public Overloads Sub subirArchivoAsync(ByVal password As String, ByVal archivo As imagen, ByVal userState As Object)
            ' The callback delegate is created on the first call and reused for every later call.
            If (Me.subirArchivoOperationCompleted Is Nothing) Then
                Me.subirArchivoOperationCompleted = AddressOf Me.OnsubirArchivoOperationCompleted
            End If
            ' The event is raised later through OnsubirArchivoOperationCompleted, not on this
            ' call's stack.
            Me.InvokeAsync("subirArchivo", New Object() {password, archivo}, Me.subirArchivoOperationCompleted, userState)
        End Sub
        
        Private Sub OnsubirArchivoOperationCompleted(ByVal arg As Object)
            ' subirArchivoCompletedEvent is the hidden backing field of the event. It is Nothing
            ' while no handler is attached, and then the reply is dropped.
            If (Not (Me.subirArchivoCompletedEvent) Is Nothing) Then
                ' InvokeAsync gives the callback an InvokeCompletedEventArgs. It carries the reply
                ' array, any exception, the cancel flag and the caller's userState.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' All four values are copied into the typed args. When the call failed, Results
                ' may be empty, and the typed Result property guards against reading it by
                ' throwing first.
                RaiseEvent subirArchivoCompleted(Me, New subirArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request shape as subirArchivo, a password plus an imagen, but sent as the
        ''' obtenerArchivo operation. It also returns a single String.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#obtenerArchivo", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function obtenerArchivo(ByVal password As String, ByVal archivo As imagen) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            Dim results() As Object = Me.Invoke("obtenerArchivo", New Object() {password, archivo})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub obtenerArchivoAsync(ByVal password As String, ByVal archivo As imagen)
            Me.obtenerArchivoAsync(password, archivo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Follows the same lazy-delegate pattern as subirArchivoAsync. This operation has its own
        ''' callback field, so completions of different operations never share a handler.
        ''' </summary>
        Public Overloads Sub obtenerArchivoAsync(ByVal password As String, ByVal archivo As imagen, ByVal userState As Object)
            If (Me.obtenerArchivoOperationCompleted Is Nothing) Then
                Me.obtenerArchivoOperationCompleted = AddressOf Me.OnobtenerArchivoOperationCompleted
            End If
            Me.InvokeAsync("obtenerArchivo", New Object() {password, archivo}, Me.obtenerArchivoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' With no handler attached to obtenerArchivoCompleted, the completion is silently
        ''' discarded.
        ''' </summary>
        Private Sub OnobtenerArchivoOperationCompleted(ByVal arg As Object)
            If (Not (Me.obtenerArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent obtenerArchivoCompleted(Me, New obtenerArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' thumb_size is the only extra parameter of the six operations. It is a String but is
        ''' written into the message as xsd:integer, so it should carry integer text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#subirImagen", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function subirImagen(ByVal password As String, ByVal imagen As imagen, <System.Xml.Serialization.SoapElementAttribute(DataType:="integer")> ByVal thumb_size As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Invoke binds the array to the parameters by position, so the order password, imagen,
            ' thumb_size must match the method signature.
            Dim results() As Object = Me.Invoke("subirImagen", New Object() {password, imagen, thumb_size})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub subirImagenAsync(ByVal password As String, ByVal imagen As imagen, ByVal thumb_size As String)
            Me.subirImagenAsync(password, imagen, thumb_size, Nothing)
        End Sub
        
        Public Overloads Sub subirImagenAsync(ByVal password As String, ByVal imagen As imagen, ByVal thumb_size As String, ByVal userState As Object)
            If (Me.subirImagenOperationCompleted Is Nothing) Then
                Me.subirImagenOperationCompleted = AddressOf Me.OnsubirImagenOperationCompleted
            End If
            ' Uses the same three-element argument order as the blocking subirImagen. The
            ' completed args later expose the String reply through Result.
            Me.InvokeAsync("subirImagen", New Object() {password, imagen, thumb_size}, Me.subirImagenOperationCompleted, userState)
        End Sub
        
        Private Sub OnsubirImagenOperationCompleted(ByVal arg As Object)
            If (Not (Me.subirImagenCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent subirImagenCompleted(Me, New subirImagenCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Here the parameter is named imagen, so the request element is named imagen, while the
        ''' archivo operations send an element named archivo. The wire name follows the parameter
        ''' name, so renaming a parameter changes the message.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#obtenerImagen", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function obtenerImagen(ByVal password As String, ByVal imagen As imagen) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            Dim results() As Object = Me.Invoke("obtenerImagen", New Object() {password, imagen})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub obtenerImagenAsync(ByVal password As String, ByVal imagen As imagen)
            Me.obtenerImagenAsync(password, imagen, Nothing)
        End Sub
        
        Public Overloads Sub obtenerImagenAsync(ByVal password As String, ByVal imagen As imagen, ByVal userState As Object)
            If (Me.obtenerImagenOperationCompleted Is Nothing) Then
                Me.obtenerImagenOperationCompleted = AddressOf Me.OnobtenerImagenOperationCompleted
            End If
            Me.InvokeAsync("obtenerImagen", New Object() {password, imagen}, Me.obtenerImagenOperationCompleted, userState)
        End Sub
        
        Private Sub OnobtenerImagenOperationCompleted(ByVal arg As Object)
            If (Not (Me.obtenerImagenCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent obtenerImagenCompleted(Me, New obtenerImagenCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request and reply shape as obtenerImagen but a separate operation name. The two
        ''' differ only in the SOAP action and method name sent to the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#obtenerImagenReal", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function obtenerImagenReal(ByVal password As String, ByVal imagen As imagen) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            Dim results() As Object = Me.Invoke("obtenerImagenReal", New Object() {password, imagen})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub obtenerImagenRealAsync(ByVal password As String, ByVal imagen As imagen)
            Me.obtenerImagenRealAsync(password, imagen, Nothing)
        End Sub
        
        Public Overloads Sub obtenerImagenRealAsync(ByVal password As String, ByVal imagen As imagen, ByVal userState As Object)
            If (Me.obtenerImagenRealOperationCompleted Is Nothing) Then
                Me.obtenerImagenRealOperationCompleted = AddressOf Me.OnobtenerImagenRealOperationCompleted
            End If
            Me.InvokeAsync("obtenerImagenReal", New Object() {password, imagen}, Me.obtenerImagenRealOperationCompleted, userState)
        End Sub
        
        Private Sub OnobtenerImagenRealOperationCompleted(ByVal arg As Object)
            If (Not (Me.obtenerImagenRealCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent obtenerImagenRealCompleted(Me, New obtenerImagenRealCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The only operation whose reply is Boolean rather than String.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#eliminarArchivo", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function eliminarArchivo(ByVal password As String, ByVal archivo As imagen) As <System.Xml.Serialization.SoapElementAttribute("return")> Boolean
            Dim results() As Object = Me.Invoke("eliminarArchivo", New Object() {password, archivo})
            ' Under Option Strict Off, converting Nothing to Boolean gives False. A nil return
            ' element therefore reads as False, the same as a negative reply.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub eliminarArchivoAsync(ByVal password As String, ByVal archivo As imagen)
            Me.eliminarArchivoAsync(password, archivo, Nothing)
        End Sub
        
        Public Overloads Sub eliminarArchivoAsync(ByVal password As String, ByVal archivo As imagen, ByVal userState As Object)
            If (Me.eliminarArchivoOperationCompleted Is Nothing) Then
                Me.eliminarArchivoOperationCompleted = AddressOf Me.OneliminarArchivoOperationCompleted
            End If
            ' Completion arrives through eliminarArchivoCompleted, whose Result property is a
            ' Boolean.
            Me.InvokeAsync("eliminarArchivo", New Object() {password, archivo}, Me.eliminarArchivoOperationCompleted, userState)
        End Sub
        
        Private Sub OneliminarArchivoOperationCompleted(ByVal arg As Object)
            If (Not (Me.eliminarArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent eliminarArchivoCompleted(Me, New eliminarArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels only the pending calls that were started with this same userState object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' A cancelled call still completes through its On...OperationCompleted method, with
            ' Cancelled set to True. Reading Result on it then throws.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' True only for a localhost URL on a port of 1024 or higher. The host check ignores case.
        ''' For example, localhost on port 8080 gives True, but localhost on the default port 80
        ''' gives False. A null or empty URL gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Guards the Uri constructor. A Nothing URL therefore counts as not local instead of
            ' throwing, which matters when the Url setter runs before any endpoint is set.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Throws UriFormatException for a relative or malformed URL.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
        
        ''' <summary>
        ''' Shape of the JSON upload reply. Its property names map to the lowercase keys success,
        ''' message, path and size.
        ''' </summary>
        Public Class ws_subir_archivo_response
            ''' <summary>
            ''' Backing fields start at False, Nothing, Nothing and 0. These are the values a reply
            ''' keeps for any key it omits.
            ''' </summary>
            Private _Success As Boolean
            Private _Message As String
            Private _Path As String
            ''' <summary>
            ''' Long, so sizes beyond the Integer range deserialize without overflow.
            ''' </summary>
            Private _Size As Long
            
            ''' <summary>
            ''' Json.NET builds instances through this public parameterless constructor and then
            ''' fills the properties through their setters.
            ''' </summary>
            Public Sub New()
                MyBase.New
            End Sub
            
            ''' <summary>
            ''' The attribute name is used both when reading and when writing. ToJson emits success,
            ''' not Success.
            ''' </summary>
            <Newtonsoft.Json.JsonPropertyAttribute("success")>  _
            Public Property Success() As Boolean
                Get
                    Return Me._Success
                End Get
                Set
                    Me._Success = value
                End Set
            End Property
            
            <Newtonsoft.Json.JsonPropertyAttribute("message")>  _
            Public Property Message() As String
                Get
                    Return Me._Message
                End Get
                Set
                    Me._Message = value
                End Set
            End Property
            
            ''' <summary>
            ''' Holds whatever path text the reply carries. Nothing here checks or normalizes it.
            ''' </summary>
            <Newtonsoft.Json.JsonPropertyAttribute("path")>  _
            Public Property Path() As String
                Get
                    Return Me._Path
                End Get
                Set
                    Me._Path = value
                End Set
            End Property
            
            <Newtonsoft.Json.JsonPropertyAttribute("size")>  _
            Public Property Size() As Long
                Get
                    Return Me._Size
                End Get
                Set
                    Me._Size = value
                End Set
            End Property
            
            ''' <summary>
            ''' Keys missing from the JSON keep their defaults: False, Nothing and 0. The JSON
            ''' literal null returns Nothing rather than an object.
            ''' </summary>
            Public Shared Function FromJson(ByVal jsonString As String) As ws_subir_archivo_response
                Try 
                    If String.IsNullOrWhiteSpace(jsonString) Then
                        ' This ArgumentException is caught by the general Catch below. Callers
                        ' therefore receive a plain Exception with the ArgumentException as its
                        ' InnerException.
                        Throw New System.ArgumentException("El JSON no puede estar vacío", NameOf(jsonString))
                    End If
                    
                    ' Malformed text, or a value of the wrong type such as "size":"abc", raises a
                    ' JsonException subtype. That exception is caught just below.
                    Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of ws_subir_archivo_response)(jsonString)
                Catch ex As Newtonsoft.Json.JsonException
                    ' An exception thrown inside a Catch block is not caught by a later Catch of
                    ' the same Try. This InvalidOperationException reaches the caller as is, with
                    ' the JsonException as its InnerException.
                    Throw New System.InvalidOperationException(String.Format("Error al deserializar JSON: {0}", ex.Message), ex)
                Catch ex As System.Exception
                    ' Catches whatever is neither a JsonException nor a throw from the block
                    ' above, including the empty-input ArgumentException. Callers that need the
                    ' cause must inspect InnerException.
                    Throw New System.Exception(String.Format("Error inesperado al procesar el JSON: {0}", ex.Message), ex)
                End Try
            End Function
            
            Public Function ToJson(Optional ByVal indented As Boolean = false) As String
                Try 
                    ' IIf evaluates both branches and returns Object, hence the CType back to
                    ' Formatting. The default is compact output on a single line.
                    Dim formatting As Newtonsoft.Json.Formatting = CType(IIf(indented, Newtonsoft.Json.Formatting.Indented, Newtonsoft.Json.Formatting.None),Newtonsoft.Json.Formatting)
                    ' Null strings are written as null, not omitted. Example: Success True and
                    ' Size 2048 with the rest unset give
                    ' {"success":true,"message":null,"path":null,"size":2048} on one line.
                    Return Newtonsoft.Json.JsonConvert.SerializeObject(Me, formatting)
                Catch ex As System.Exception
                    ' Every serialization failure is rewrapped as a plain Exception whose message
                    ' starts with the fixed prefix. The original failure is kept as
                    ' InnerException.
                    Throw New System.Exception(String.Format("Error al serializar a JSON: {0}", ex.Message), ex)
                End Try
            End Function
        End Class
    End Class
    
    ''' <summary>
    ''' The single argument type shared by all six operations. It is sent as a SOAP-encoded complex
    ''' type in the service namespace, with each public property becoming an element of the same
    ''' name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://zentanix.com.ar/wsdl")>  _
    Public Class imagen
        
        ''' <summary>
        ''' Each property reads and writes its field directly, with no checks. Any value, including
        ''' Nothing, is sent as is.
        ''' </summary>
        Private idField As String
        
        Private nombreField As String
        
        Private ubicacionField As String
        
        Private contenidoField As String
        
        Private extensionField As String
        
        ''' <summary>
        ''' Boolean fields default to False, so an imagen built without setting them sends preferido
        ''' and error as False.
        ''' </summary>
        Private preferidoField As Boolean
        
        Private errorField As Boolean
        
        ''' <summary>
        ''' Held as a String but declared xsd:integer in the message, so it should hold integer
        ''' text.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="integer")>  _
        Public Property id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        Public Property nombre() As String
            Get
                Return Me.nombreField
            End Get
            Set
                Me.nombreField = value
            End Set
        End Property
        
        Public Property ubicacion() As String
            Get
                Return Me.ubicacionField
            End Get
            Set
                Me.ubicacionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Stored as text. This class does not encode or decode the content; whatever string is
        ''' assigned travels in the message unchanged.
        ''' </summary>
        Public Property contenido() As String
            Get
                Return Me.contenidoField
            End Get
            Set
                Me.contenidoField = value
            End Set
        End Property
        
        Public Property extension() As String
            Get
                Return Me.extensionField
            End Get
            Set
                Me.extensionField = value
            End Set
        End Property
        
        Public Property preferido() As Boolean
            Get
                Return Me.preferidoField
            End Get
            Set
                Me.preferidoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Bracketed because Error is a Visual Basic keyword. It still serializes under the name
        ''' error.
        ''' </summary>
        Public Property [error]() As Boolean
            Get
                Return Me.errorField
            End Get
            Set
                Me.errorField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries one subirArchivo completion. The base class holds Error, Cancelled and UserState,
    ''' while this class adds the typed Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class subirArchivoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The reply array taken from InvokeCompletedEventArgs.Results. Only its first element is
        ''' ever read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, in practice the proxy's completion callback,
        ''' creates these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so check Error and Cancelled before
                ' reading Result.
                Me.RaiseExceptionIfNecessary
                ' RaiseExceptionIfNecessary throws TargetInvocationException wrapping Error when
                ' the call failed, and InvalidOperationException when it was cancelled. Only a
                ' successful call reaches this index.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class obtenerArchivoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same layout as the other args classes: a private copy of the reply array, exposed
        ''' through a typed Result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Holds the String returned by obtenerArchivo. Reading it throws if the call failed or was
        ''' cancelled.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class subirImagenCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the subirImagen reply array; Result reads its first element as a String.
        ''' </summary>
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class obtenerImagenCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the obtenerImagen reply array; Result reads its first element as a String.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Holds the String returned by obtenerImagen. Reading it throws if the call failed or was
        ''' cancelled.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class obtenerImagenRealCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the obtenerImagenReal reply array; Result reads its first element as a String.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Holds the String returned by obtenerImagenReal. Reading it throws if the call failed or
        ''' was cancelled.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class eliminarArchivoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the eliminarArchivo reply array; Result reads its first element as a Boolean.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Holds the Boolean returned by eliminarArchivo. Reading it throws if the call failed or
        ''' was cancelled.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' As in the blocking eliminarArchivo, a Nothing element converts to False here
                ' rather than throwing.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    ''' <summary>
    ''' In every RaiseEvent call the sender is the proxy instance itself. A handler can cast sender
    ''' back to the proxy to start another call or to cancel.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub subirArchivoCompletedEventHandler(ByVal sender As Object, ByVal e As subirArchivoCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub obtenerArchivoCompletedEventHandler(ByVal sender As Object, ByVal e As obtenerArchivoCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub subirImagenCompletedEventHandler(ByVal sender As Object, ByVal e As subirImagenCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub obtenerImagenCompletedEventHandler(ByVal sender As Object, ByVal e As obtenerImagenCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub obtenerImagenRealCompletedEventHandler(ByVal sender As Object, ByVal e As obtenerImagenRealCompletedEventArgs)

    ''' <summary>
    ''' Handler signature for eliminarArchivoCompleted. It receives the args whose Result is the
    ''' Boolean reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub eliminarArchivoCompletedEventHandler(ByVal sender As Object, ByVal e As eliminarArchivoCompletedEventArgs)

End Namespace
