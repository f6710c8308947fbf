' A SOAP client for a login service. ServicioLogin sends three RPC-style operations, and each one
' passes an application user and password plus a login or account identifier and its password,
' then returns a DatosCuenta record read from the reply. Each operation has a blocking form that
' calls Invoke and takes the first result. Its async overloads call InvokeAsync with a cached
' callback, which wraps the completion data in a typed event args class whose Result rethrows any
' error or cancellation. The endpoint comes from application settings at construction, and the
' shadowed Url and UseDefaultCredentials share one flag that decides whether default credentials
' are dropped when the URL moves off a local endpoint.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AutLogin
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServicioLoginBinding", [Namespace]:="urn:LOGIN")>  _
    Public Class ServicioLogin
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for autByLoginCorreoAsync, created on the first async call and
        ''' reused by every later one.
        ''' </summary>
        Private autByLoginCorreoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Same role as the field above, for autByLoginAsync.
        ''' </summary>
        Private autByLoginOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Same role, for autByCuentaAsync.
        ''' </summary>
        Private autByCuentaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has assigned UseDefaultCredentials, or when the constructor's URL
        ''' was not local. While it stays false, moving Url from a local endpoint to a non-local one
        ''' clears default credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter, so the local-endpoint check there runs against
            ' the base URL before this assignment.
            Me.Url = My.MySettings.Default.ServicioAlumnos_AutLogin_ServicioLogin
            ' A local endpoint (host localhost, port 1024 or above) gets the default credentials
            ' automatically. The flag stays false so that a later switch to a remote URL can undo
            ' this.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local start URL the flag is true, so later Url changes leave
                ' UseDefaultCredentials alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' This reads MyBase.Url before the assignment below, so it tests the old URL
                ' against the new one. Example: constructed with a localhost URL on port 8080,
                ' UseDefaultCredentials is true and the flag is false. Setting Url to another host
                ' meets all three conditions, so credentials are turned off first. Had the caller
                ' set UseDefaultCredentials, the flag would be true and their choice would be
                ' kept.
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
                ' Any assignment, even one that keeps the same value, marks the choice as the
                ' caller's and turns off the automatic reset in the Url setter.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event autByLoginCorreoCompleted As autByLoginCorreoCompletedEventHandler
        
        '''<remarks/>
        Public Event autByLoginCompleted As autByLoginCompletedEventHandler
        
        '''<remarks/>
        Public Event autByCuentaCompleted As autByCuentaCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://localhost/reservacion/include/autsrv.php", RequestNamespace:="urn:LOGIN", ResponseNamespace:="urn:LOGIN")>  _
        Public Function autByLoginCorreo(ByVal userapp As String, ByVal passapp As String, ByVal login As String, ByVal pass As String) As <System.Xml.Serialization.SoapElementAttribute("return")> DatosCuenta
            ' Invoke finds this method's SoapRpcMethod attribute by the name string, so the name
            ' must match the method. The arguments go out in parameter order, and results(0) holds
            ' the "return" element. A SOAP fault is thrown from Invoke, so the cast is never
            ' reached.
            Dim results() As Object = Me.Invoke("autByLoginCorreo", New Object() {userapp, passapp, login, pass})
            Return CType(results(0),DatosCuenta)
        End Function
        
        '''<remarks/>
        Public Overloads Sub autByLoginCorreoAsync(ByVal userapp As String, ByVal passapp As String, ByVal login As String, ByVal pass As String)
            ' Passes Nothing as userState, so this call cannot later be told apart from others in
            ' CancelAsync or in the completion event.
            Me.autByLoginCorreoAsync(userapp, passapp, login, pass, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub autByLoginCorreoAsync(ByVal userapp As String, ByVal passapp As String, ByVal login As String, ByVal pass As String, ByVal userState As Object)
            ' Lazy creation means all async calls of this operation share one delegate instance.
            If (Me.autByLoginCorreoOperationCompleted Is Nothing) Then
                Me.autByLoginCorreoOperationCompleted = AddressOf Me.OnautByLoginCorreoOperationCompleted
            End If
            ' The base class posts the callback through the SendOrPostCallback, so it runs on the
            ' synchronization context that was current when the call began.
            Me.InvokeAsync("autByLoginCorreo", New Object() {userapp, passapp, login, pass}, Me.autByLoginCorreoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' arg is the InvokeCompletedEventArgs built by the base class. When nothing is subscribed,
        ''' the result and any error are dropped silently.
        ''' </summary>
        Private Sub OnautByLoginCorreoOperationCompleted(ByVal arg As Object)
            ' autByLoginCorreoCompletedEvent is the event's implicit backing field, and Nothing
            ' means there are no subscribers.
            If (Not (Me.autByLoginCorreoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error, Cancelled and UserState pass through unchanged. An error only becomes an
                ' exception when a handler reads Result.
                RaiseEvent autByLoginCorreoCompleted(Me, New autByLoginCorreoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://localhost/reservacion/include/autsrv.php", RequestNamespace:="urn:LOGIN", ResponseNamespace:="urn:LOGIN")>  _
        Public Function autByLogin(ByVal userapp As String, ByVal passapp As String, ByVal login As String, ByVal pass As String) As <System.Xml.Serialization.SoapElementAttribute("return")> DatosCuenta
            ' Same request shape as autByLoginCorreo; only the operation name sent to the server
            ' differs.
            Dim results() As Object = Me.Invoke("autByLogin", New Object() {userapp, passapp, login, pass})
            Return CType(results(0),DatosCuenta)
        End Function
        
        '''<remarks/>
        Public Overloads Sub autByLoginAsync(ByVal userapp As String, ByVal passapp As String, ByVal login As String, ByVal pass As String)
            Me.autByLoginAsync(userapp, passapp, login, pass, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub autByLoginAsync(ByVal userapp As String, ByVal passapp As String, ByVal login As String, ByVal pass As String, ByVal userState As Object)
            If (Me.autByLoginOperationCompleted Is Nothing) Then
                Me.autByLoginOperationCompleted = AddressOf Me.OnautByLoginOperationCompleted
            End If
            Me.InvokeAsync("autByLogin", New Object() {userapp, passapp, login, pass}, Me.autByLoginOperationCompleted, userState)
        End Sub
        
        Private Sub OnautByLoginOperationCompleted(ByVal arg As Object)
            If (Not (Me.autByLoginCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent autByLoginCompleted(Me, New autByLoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://localhost/reservacion/include/autsrv.php", RequestNamespace:="urn:LOGIN", ResponseNamespace:="urn:LOGIN")>  _
        Public Function autByCuenta(ByVal userapp As String, ByVal passapp As String, ByVal cuenta As String, ByVal pass As String) As <System.Xml.Serialization.SoapElementAttribute("return")> DatosCuenta
            ' The account identifier travels in the third position, where the other two operations
            ' send the login.
            Dim results() As Object = Me.Invoke("autByCuenta", New Object() {userapp, passapp, cuenta, pass})
            Return CType(results(0),DatosCuenta)
        End Function
        
        '''<remarks/>
        Public Overloads Sub autByCuentaAsync(ByVal userapp As String, ByVal passapp As String, ByVal cuenta As String, ByVal pass As String)
            Me.autByCuentaAsync(userapp, passapp, cuenta, pass, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub autByCuentaAsync(ByVal userapp As String, ByVal passapp As String, ByVal cuenta As String, ByVal pass As String, ByVal userState As Object)
            If (Me.autByCuentaOperationCompleted Is Nothing) Then
                Me.autByCuentaOperationCompleted = AddressOf Me.OnautByCuentaOperationCompleted
            End If
            Me.InvokeAsync("autByCuenta", New Object() {userapp, passapp, cuenta, pass}, Me.autByCuentaOperationCompleted, userState)
        End Sub
        
        Private Sub OnautByCuentaOperationCompleted(ByVal arg As Object)
            If (Not (Me.autByCuentaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent autByCuentaCompleted(Me, New autByCuentaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' userState must be the same object given to the async call; calls started without a
            ' userState pass Nothing.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as a local endpoint. Example: host localhost with port 8080
        ''' gives True, since 8080 is at least 1024 and the host matches ignoring case. Host
        ''' localhost with no port gives False, because the http default port 80 is below 1024. Any
        ''' other host gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing returns False before any parsing is tried.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri throws on a relative or malformed URL, and the constructor and the Url
            ' setter pass that exception on.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:LOGIN")>  _
    Public Class DatosCuenta
        
        ''' <summary>
        ''' DatosCuenta is the record returned by all three operations. Each private field backs the
        ''' property of the same name, and the SOAP serializer fills those properties from
        ''' same-named elements in the urn:LOGIN namespace.
        ''' </summary>
        Private nombreField As String
        
        Private cuentaField As String
        
        Private cuentatrabField As String
        
        Private cuentaalumnoField As String
        
        Private dependenciaField As String
        
        Private estadoField As String
        
        '''<remarks/>
        Public Property nombre() As String
            Get
                Return Me.nombreField
            End Get
            Set
                Me.nombreField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property cuenta() As String
            Get
                Return Me.cuentaField
            End Get
            Set
                Me.cuentaField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property cuentatrab() As String
            Get
                Return Me.cuentatrabField
            End Get
            Set
                Me.cuentatrabField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property cuentaalumno() As String
            Get
                Return Me.cuentaalumnoField
            End Get
            Set
                Me.cuentaalumnoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dependencia() As String
            Get
                Return Me.dependenciaField
            End Get
            Set
                Me.dependenciaField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property estado() As String
            Get
                Return Me.estadoField
            End Get
            Set
                Me.estadoField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub autByLoginCorreoCompletedEventHandler(ByVal sender As Object, ByVal e As autByLoginCorreoCompletedEventArgs)
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class autByLoginCorreoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw result array from InvokeAsync; Result reads only index 0.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the proxy's completion handler, can build
        ''' one.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As DatosCuenta
            Get
                ' Throws InvalidOperationException if the call was cancelled, or a
                ' TargetInvocationException wrapping Error if it failed. Handlers should check
                ' Error and Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),DatosCuenta)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub autByLoginCompletedEventHandler(ByVal sender As Object, ByVal e As autByLoginCompletedEventArgs)
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class autByLoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same role as in autByLoginCorreoCompletedEventArgs.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As DatosCuenta
            Get
                ' Throws when the call failed or was cancelled, before the cast is attempted.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),DatosCuenta)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub autByCuentaCompletedEventHandler(ByVal sender As Object, ByVal e As autByCuentaCompletedEventArgs)
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class autByCuentaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same role as in the other two event args classes.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As DatosCuenta
            Get
                ' Throws when the call failed or was cancelled, before the cast is attempted.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),DatosCuenta)
            End Get
        End Property
    End Class
End Namespace
