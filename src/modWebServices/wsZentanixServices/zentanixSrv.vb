' Client proxy for a remote SOAP service with one operation, getDateTime, which sends a password
' and returns a string. The blocking call returns element 0 of the reply. The asynchronous call
' passes a reused callback to the base protocol, which raises getDateTimeCompleted with a typed
' event-args object. URL and default-credential handling match the SMS client: the endpoint comes
' from application settings, and a flag records whether credentials were set by the caller.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace modWebServices.wsZentanixServices
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="zentanixSrvBinding", [Namespace]:="localhost")>  _
    Public Class zentanixSrv
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first getDateTimeAsync call and reused afterwards.
        ''' </summary>
        Private getDateTimeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on by the constructor for a local
        ''' endpoint; the Url setter may then switch them off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter, which checks the URL being left before storing
            ' the new one.
            Me.Url = My.MySettings.Default.modWebServices_wsZentanixServices_zentanixSrv
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' The setter marks credentials as explicit, so the following line must reset the
                ' flag to keep them revocable.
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
                ' Example: starting on localhost port 8080 and then setting a remote URL turns
                ' default credentials off, unless the caller set UseDefaultCredentials in between.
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
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event getDateTimeCompleted As getDateTimeCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://servicios.proveedor-sms.example/ws/hora.php/getDateTime", RequestNamespace:="localhost", ResponseNamespace:="localhost")>  _
        Public Function getDateTime(ByVal password As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' Sends only the password; the "return" element of the reply comes back as element 0
            ' and is cast to String.
            Dim results() As Object = Me.Invoke("getDateTime", New Object() {password})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getDateTimeAsync(ByVal password As String)
            Me.getDateTimeAsync(password, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getDateTimeAsync(ByVal password As String, ByVal userState As Object)
            ' Builds the callback delegate once so later calls reuse it.
            If (Me.getDateTimeOperationCompleted Is Nothing) Then
                Me.getDateTimeOperationCompleted = AddressOf Me.OngetDateTimeOperationCompleted
            End If
            Me.InvokeAsync("getDateTime", New Object() {password}, Me.getDateTimeOperationCompleted, userState)
        End Sub
        
        Private Sub OngetDateTimeOperationCompleted(ByVal arg As Object)
            ' Skips building event args when no handler is attached to getDateTimeCompleted.
            If (Not (Me.getDateTimeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getDateTimeCompleted(Me, New getDateTimeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' True only for a localhost host on port 1024 or higher. For example, port 8080 gives True
        ''' and the default port 80 gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Throws UriFormatException for a relative or malformed URL, so such a URL fails in
            ' the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getDateTimeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array kept as received; element 0 holds the date-time string after success.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so check Error and Cancelled before
                ' reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
