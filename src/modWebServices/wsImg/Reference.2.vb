' Provides a SOAP RPC client for a remote file and image store, together with the data types it
' exchanges: the imagen record sent with each call, one completion-argument class per operation,
' and a JSON response wrapper. The six operations all follow the same path. A synchronous function
' packs its arguments into an object array for Invoke and casts element 0 of the reply, while a
' pair of Async overloads starts InvokeAsync with a lazily created callback that raises the
' matching Completed event. The Url and UseDefaultCredentials properties share a flag that records
' whether the caller chose credentials, so moving from a localhost endpoint to a remote one drops
' default credentials only when the caller never set them.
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
    ''' Client proxy whose binding attribute ties every SoapRpcMethod below to one WSDL binding and
    ''' namespace, so each call is sent as an RPC-encoded SOAP request against that binding.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ZentanixWsdlBinding", [Namespace]:="http://zentanix.com.ar/wsdl")>  _
    Public Class ZentanixWsdl
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks are cached per operation: each is created on first async use and
        ''' reused by every later async call of the same operation.
        ''' </summary>
        Private subirArchivoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private obtenerArchivoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private subirImagenOperationCompleted As System.Threading.SendOrPostCallback
        
        Private obtenerImagenOperationCompleted As System.Threading.SendOrPostCallback
        
        Private obtenerImagenRealOperationCompleted As System.Threading.SendOrPostCallback
        
        Private eliminarArchivoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has chosen credentials, or when the constructor found a non-local
        ''' URL. While False, the Url setter may turn default credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The starting endpoint comes from application settings and is assigned through the
        ''' shadowed Url setter, so the credential rules below already apply during construction.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.My.MySettings.Default.modWebServices_wsImg_ZentanixWsdl
            ' For a localhost endpoint on a high port, default credentials are switched on for the
            ' caller.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must come after the assignment above: the shadowed UseDefaultCredentials setter
                ' has just set the flag to True, and resetting it marks the credentials as
                ' implicit so a later move to a remote URL can undo them.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a remote starting URL the flag is set even though nothing was assigned,
                ' which means later Url changes never alter the credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that each endpoint change can adjust default credentials before
        ''' the new address takes effect.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The old address (MyBase.Url) must be tested before it is overwritten. Example:
                ' going from localhost:8080 to a remote host with the flag False turns default
                ' credentials off, while going from localhost to localhost leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' Assigned after the credential check, because the check depends on the previous
                ' address.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed so that any caller assignment, even to the current value, marks the credentials
        ''' as explicitly chosen.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once True, the Url setter no longer overrides the caller's choice.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised on the completion callback path only, and only when a handler is attached;
        ''' callers read the outcome through the event argument's Result.
        ''' </summary>
        Public Event subirArchivoCompleted As subirArchivoCompletedEventHandler
        
        Public Event obtenerArchivoCompleted As obtenerArchivoCompletedEventHandler
        
        Public Event subirImagenCompleted As subirImagenCompletedEventHandler
        
        Public Event obtenerImagenCompleted As obtenerImagenCompletedEventHandler
        
        Public Event obtenerImagenRealCompleted As obtenerImagenRealCompletedEventHandler
        
        Public Event eliminarArchivoCompleted As eliminarArchivoCompletedEventHandler
        
        ''' <summary>
        ''' Sends the password and the imagen record as RPC parameters and returns the service's
        ''' string reply unchanged. Any SOAP fault or transport error surfaces as an exception from
        ''' Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#subirArchivo", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function subirArchivo(ByVal password As String, ByVal archivo As imagen) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The array order must match the method signature, because Invoke serializes the
            ' parameters positionally.
            Dim results() As Object = Me.Invoke("subirArchivo", New Object() {password, archivo})
            ' Element 0 holds the single "return" part of the response. With Option Strict Off,
            ' CType here is a runtime conversion.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub subirArchivoAsync(ByVal password As String, ByVal archivo As imagen)
            Me.subirArchivoAsync(password, archivo, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState is handed to InvokeAsync so that CancelAsync can target this call and the
        ''' Completed event can hand it back to the caller.
        ''' </summary>
        Public Overloads Sub subirArchivoAsync(ByVal password As String, ByVal archivo As imagen, ByVal userState As Object)
            ' Lazy creation means the delegate is built once per client instance and shared by all
            ' concurrent calls of this operation.
            If (Me.subirArchivoOperationCompleted Is Nothing) Then
                Me.subirArchivoOperationCompleted = AddressOf Me.OnsubirArchivoOperationCompleted
            End If
            Me.InvokeAsync("subirArchivo", New Object() {password, archivo}, Me.subirArchivoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the InvokeCompletedEventArgs from the base class and rewraps its results,
        ''' error, cancel flag and user state into the typed event args.
        ''' </summary>
        Private Sub OnsubirArchivoOperationCompleted(ByVal arg As Object)
            ' subirArchivoCompletedEvent is the hidden backing field that VB creates for the
            ' event; checking it avoids building event args when nobody listens.
            If (Not (Me.subirArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent subirArchivoCompleted(Me, New subirArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#obtenerArchivo", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function obtenerArchivo(ByVal password As String, ByVal archivo As imagen) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            Dim results() As Object = Me.Invoke("obtenerArchivo", New Object() {password, archivo})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub obtenerArchivoAsync(ByVal password As String, ByVal archivo As imagen)
            Me.obtenerArchivoAsync(password, archivo, Nothing)
        End Sub
        
        Public Overloads Sub obtenerArchivoAsync(ByVal password As String, ByVal archivo As imagen, ByVal userState As Object)
            If (Me.obtenerArchivoOperationCompleted Is Nothing) Then
                Me.obtenerArchivoOperationCompleted = AddressOf Me.OnobtenerArchivoOperationCompleted
            End If
            Me.InvokeAsync("obtenerArchivo", New Object() {password, archivo}, Me.obtenerArchivoOperationCompleted, userState)
        End Sub
        
        Private Sub OnobtenerArchivoOperationCompleted(ByVal arg As Object)
            If (Not (Me.obtenerArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent obtenerArchivoCompleted(Me, New obtenerArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' thumb_size is typed String but serialized as an XML Schema integer, so it must hold
        ''' numeric text such as "150" for serialization to succeed.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#subirImagen", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function subirImagen(ByVal password As String, ByVal imagen As imagen, <System.Xml.Serialization.SoapElementAttribute(DataType:="integer")> ByVal thumb_size As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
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
            Me.InvokeAsync("subirImagen", New Object() {password, imagen, thumb_size}, Me.subirImagenOperationCompleted, userState)
        End Sub
        
        Private Sub OnsubirImagenOperationCompleted(ByVal arg As Object)
            If (Not (Me.subirImagenCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent subirImagenCompleted(Me, New subirImagenCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request shape as obtenerArchivo, sent under a different SOAP action; the string
        ''' reply is returned uninterpreted.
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
        ''' Sends the same two parameters as obtenerImagen but uses its own SOAP action and returns
        ''' its own string reply.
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
        ''' The only operation with a Boolean return; element 0 of the reply is converted with
        ''' CType, so a missing or non-Boolean value raises an exception at that point.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:ZentanixWsdl#eliminarArchivo", RequestNamespace:="http://zentanix.com.ar/wsdl", ResponseNamespace:="http://zentanix.com.ar/wsdl")>  _
        Public Function eliminarArchivo(ByVal password As String, ByVal archivo As imagen) As <System.Xml.Serialization.SoapElementAttribute("return")> Boolean
            Dim results() As Object = Me.Invoke("eliminarArchivo", New Object() {password, archivo})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub eliminarArchivoAsync(ByVal password As String, ByVal archivo As imagen)
            Me.eliminarArchivoAsync(password, archivo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Follows the same lazy callback setup as the other operations; the Boolean result reaches
        ''' the caller through eliminarArchivoCompletedEventArgs.Result.
        ''' </summary>
        Public Overloads Sub eliminarArchivoAsync(ByVal password As String, ByVal archivo As imagen, ByVal userState As Object)
            If (Me.eliminarArchivoOperationCompleted Is Nothing) Then
                Me.eliminarArchivoOperationCompleted = AddressOf Me.OneliminarArchivoOperationCompleted
            End If
            Me.InvokeAsync("eliminarArchivo", New Object() {password, archivo}, Me.eliminarArchivoOperationCompleted, userState)
        End Sub
        
        Private Sub OneliminarArchivoOperationCompleted(ByVal arg As Object)
            If (Not (Me.eliminarArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent eliminarArchivoCompleted(Me, New eliminarArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which cancels the pending async call started with the same
        ''' userState. That call then completes with Cancelled set, and its Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for a URL whose host is localhost, compared without regard to case,
        ''' and whose port is at least 1024. Nothing yields False before any parsing is done.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A string that is not an absolute URI makes the Uri constructor throw, and that
            ' exception propagates out of the Url setter and the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
        
        ''' <summary>
        ''' JSON shape for upload replies. The string returned by the SOAP calls can be parsed into
        ''' this type; JsonProperty maps the lowercase keys success, message, path and size onto
        ''' these properties.
        ''' </summary>
        Public Class ws_subir_archivo_response
            
            <JsonProperty("success")>  _
            Public Property Success() As Boolean
            
            <JsonProperty("message")>  _
            Public Property Message() As String
            
            <JsonProperty("path")>  _
            Public Property Path() As String
            
            <JsonProperty("size")>  _
            Public Property Size() As Long
            
            ''' <summary>
            ''' Convierte un JSON a un objeto de la clase ws_subir_archivo_response
            ''' </summary>
            ''' <param name="jsonString">String JSON a convertir</param>
            ''' <returns>Objeto ws_subir_archivo_response</returns>
            Public Shared Function FromJson(jsonString As String) As ws_subir_archivo_response
                ' Every failure leaves this function wrapped in a new exception, with the original
                ' kept as InnerException.
                Try
                    ' The ArgumentException thrown here is not a JsonException, so it is caught by
                    ' the general handler below and reaches the caller wrapped in a plain
                    ' Exception.
                    If String.IsNullOrWhiteSpace(jsonString) Then
                        Throw New ArgumentException("El JSON no puede estar vacío", NameOf(jsonString))
                    End If

                    ' Keys absent from the JSON keep their defaults (False, Nothing, 0). The JSON
                    ' literal null makes Newtonsoft return Nothing rather than throw.
                    Dim result As ws_subir_archivo_response = JsonConvert.DeserializeObject(Of ws_subir_archivo_response)(jsonString)

                    Return result
                Catch ex As JsonException
                    ' Malformed JSON or values that do not fit the property types, such as text
                    ' for size, end up here as InvalidOperationException.
                    Throw New InvalidOperationException($"Error al deserializar JSON: {ex.Message}", ex)
                Catch ex As Exception
                    ' Catches everything else, including the empty-input ArgumentException above.
                    Throw New Exception($"Error inesperado al procesar el JSON: {ex.Message}", ex)
                End Try
            End Function
    
            ''' <summary>
            ''' Convierte el objeto actual a su representación JSON
            ''' </summary>
            ''' <returns>String JSON que representa el objeto</returns>
            Public Function ToJson(Optional indented As Boolean = False) As String
                Try
                    ' Despite its name, settings holds only a Formatting value; no serializer
                    ' settings are passed, so Newtonsoft defaults apply and the JsonProperty names
                    ' are used as keys.
                    Dim settings As Newtonsoft.Json.Formatting = If(indented, Formatting.Indented, Formatting.None)
                    Return JsonConvert.SerializeObject(Me, settings)
                Catch ex As Exception
                    Throw New Exception($"Error al serializar a JSON: {ex.Message}", ex)
                End Try
            End Function
        End Class
    End Class
    
    ''' <summary>
    ''' Parameter record that every operation sends. SoapType places it in the service namespace so
    ''' that the RPC encoding matches what the binding expects.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://zentanix.com.ar/wsdl")>  _
    Public Class imagen
        Inherits Object
        
        Private idField As String
        
        Private nombreField As String
        
        Private ubicacionField As String
        
        Private contenidoField As String
        
        Private extensionField As String
        
        Private preferidoField As Boolean
        
        Private errorField As Boolean
        
        ''' <summary>
        ''' id is kept as a string but encoded as an XML Schema integer, so it must contain numeric
        ''' text when the record is serialized.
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
        ''' contenido travels as a plain string element; any encoding of file bytes into text is
        ''' left to the caller.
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
        ''' Bracketed because Error is a VB keyword; the serialized element name is still error.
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
    ''' Typed completion args for subirArchivo. The raw result array is kept and read only through
    ''' Result, so errors and cancellation are checked before the value is touched.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class subirArchivoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only the client's completion handler creates these. The base class stores the
        ''' exception, the cancel flag and the user state.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading Result on a failed or cancelled call throws instead of returning a value, so
        ''' callers should check Error and Cancelled first.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                ' The base class throws here when the call was cancelled or ended with an error,
                ' wrapping that error.
                Me.RaiseExceptionIfNecessary
                ' Reached only on success; element 0 is the same return part that the synchronous
                ' method reads.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class obtenerArchivoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Behaves like the other Result properties: it throws for failed or cancelled calls and
        ''' otherwise returns the first reply element as a string.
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
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' thumb_size does not affect this value; it is just the first reply element converted to
        ''' String.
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
    Public Class obtenerImagenCompletedEventArgs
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class obtenerImagenRealCompletedEventArgs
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class eliminarArchivoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Unlike the other completion args, this one yields a Boolean, matching eliminarArchivo's
        ''' return type.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' When results(0) is Nothing, CType converts it to False rather than throwing.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
End Namespace
