' Client proxy for a SOAP web service with four operations: two take no arguments and return
' arrays of Archivo records, and two take a string and return raw bytes. Each operation has a
' blocking method that calls Invoke and takes the first element of the result array. Each also has
' an asynchronous pair that calls InvokeAsync with a cached callback; that callback raises a typed
' Completed event whose arguments rethrow any error or cancellation when Result is read. The
' endpoint URL comes from application settings, and a private flag records whether default
' credentials were set by the caller, so that moving from a local endpoint to a remote one drops
' them.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SEDWebservice
    
    ''' <summary>
    ''' The SOAP proxy itself: it holds the endpoint URL and credential settings, sends each call,
    ''' and raises one Completed event per operation for asynchronous calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SEDSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class SED
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these four delegate fields stays Nothing until its operation is first started
        ''' asynchronously, and is then reused for every later call on this instance.
        ''' </summary>
        Private ListadoFicherosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ListadoFicherosProgramaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private descargaArchivoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private descargaArchivoProgramaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller, or the constructor for a non-local URL, has decided the credential
        ''' setting. While it is False, the Url setter may turn default credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint URL from settings and enables default credentials only when that URL
        ''' counts as local under IsLocalFileSystemWebService.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowed Url setter below, so the credential check
            ' there runs once here, while the flag still holds its initial False.
            Me.Url = My.MySettings.Default.SEDGenerator_SEDWebservice_SED
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Setting the shadowed property also sets the flag to True, so the next line must
                ' come after it to put the flag back to False. Without it, a later switch to a
                ' remote URL would keep default credentials switched on.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the endpoint can also change the credential
        ''' setting.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are removed only in one case: the old URL is local, the
                ' caller never set credentials, and the new URL is not local. For example, with an
                ' old host of localhost on port 8080 and a new remote host, the flag is still
                ' False, so UseDefaultCredentials becomes False before the URL changes.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment made through this property counts as the caller's own choice. Afterwards
        ''' the Url setter leaves the credential setting alone.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each event is raised once per asynchronous call to its operation, whether the call
        ''' succeeds, fails or is cancelled. The event arguments carry the outcome.
        ''' </summary>
        Public Event ListadoFicherosCompleted As ListadoFicherosCompletedEventHandler
        
        Public Event ListadoFicherosProgramaCompleted As ListadoFicherosProgramaCompletedEventHandler
        
        Public Event descargaArchivoCompleted As descargaArchivoCompletedEventHandler
        
        Public Event descargaArchivoProgramaCompleted As descargaArchivoProgramaCompletedEventHandler
        
        ''' <summary>
        ''' Blocking call with no parameters. Invoke returns the response values in an object array,
        ''' and the first element is the deserialized Archivo array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ListadoFicheros", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListadoFicheros() As <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> Archivo()
            ' The empty argument array matches the operation's empty parameter list.
            Dim results() As Object = Me.Invoke("ListadoFicheros", New Object(-1) {})
            Return CType(results(0),Archivo())
        End Function
        
        Public Overloads Sub ListadoFicherosAsync()
            Me.ListadoFicherosAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' userState comes back unchanged in the event arguments and identifies this call to
        ''' CancelAsync. The overload without it passes Nothing.
        ''' </summary>
        Public Overloads Sub ListadoFicherosAsync(ByVal userState As Object)
            ' The delegate is created only on first use, so repeated calls do not build a new
            ' callback each time.
            If (Me.ListadoFicherosOperationCompleted Is Nothing) Then
                Me.ListadoFicherosOperationCompleted = AddressOf Me.OnListadoFicherosOperationCompleted
            End If
            ' Returns at once. On completion the base class posts to
            ' OnListadoFicherosOperationCompleted through the synchronization context that was
            ' current when this call was made.
            Me.InvokeAsync("ListadoFicheros", New Object(-1) {}, Me.ListadoFicherosOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Converts the library's InvokeCompletedEventArgs into the typed arguments of this
        ''' operation and raises the event.
        ''' </summary>
        Private Sub OnListadoFicherosOperationCompleted(ByVal arg As Object)
            ' ListadoFicherosCompletedEvent is the backing field that Visual Basic creates for the
            ' event. When no handler is attached, no event arguments are built and the result is
            ' dropped.
            If (Not (Me.ListadoFicherosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ListadoFicherosCompleted(Me, New ListadoFicherosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Follows the same pattern as ListadoFicheros for a second listing operation. Its
        ''' blocking, asynchronous and callback members match those above one for one.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ListadoFicherosPrograma", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListadoFicherosPrograma() As <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> Archivo()
            Dim results() As Object = Me.Invoke("ListadoFicherosPrograma", New Object(-1) {})
            Return CType(results(0),Archivo())
        End Function
        
        Public Overloads Sub ListadoFicherosProgramaAsync()
            Me.ListadoFicherosProgramaAsync(Nothing)
        End Sub
        
        Public Overloads Sub ListadoFicherosProgramaAsync(ByVal userState As Object)
            If (Me.ListadoFicherosProgramaOperationCompleted Is Nothing) Then
                Me.ListadoFicherosProgramaOperationCompleted = AddressOf Me.OnListadoFicherosProgramaOperationCompleted
            End If
            Me.InvokeAsync("ListadoFicherosPrograma", New Object(-1) {}, Me.ListadoFicherosProgramaOperationCompleted, userState)
        End Sub
        
        Private Sub OnListadoFicherosProgramaOperationCompleted(ByVal arg As Object)
            If (Not (Me.ListadoFicherosProgramaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ListadoFicherosProgramaCompleted(Me, New ListadoFicherosProgramaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends archivo as the only request parameter. The response element holds base64 text,
        ''' which the serializer decodes into the byte array returned here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/descargaArchivo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function descargaArchivo(ByVal archivo As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("descargaArchivo", New Object() {archivo})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub descargaArchivoAsync(ByVal archivo As String)
            Me.descargaArchivoAsync(archivo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Asynchronous form of descargaArchivo. The archivo value is packed into the argument
        ''' array in the same way as in the blocking call.
        ''' </summary>
        Public Overloads Sub descargaArchivoAsync(ByVal archivo As String, ByVal userState As Object)
            If (Me.descargaArchivoOperationCompleted Is Nothing) Then
                Me.descargaArchivoOperationCompleted = AddressOf Me.OndescargaArchivoOperationCompleted
            End If
            Me.InvokeAsync("descargaArchivo", New Object() {archivo}, Me.descargaArchivoOperationCompleted, userState)
        End Sub
        
        Private Sub OndescargaArchivoOperationCompleted(ByVal arg As Object)
            If (Not (Me.descargaArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent descargaArchivoCompleted(Me, New descargaArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as descargaArchivo for a second download operation, including its
        ''' asynchronous pair and completion callback.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/descargaArchivoPrograma", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function descargaArchivoPrograma(ByVal archivo As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("descargaArchivoPrograma", New Object() {archivo})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub descargaArchivoProgramaAsync(ByVal archivo As String)
            Me.descargaArchivoProgramaAsync(archivo, Nothing)
        End Sub
        
        Public Overloads Sub descargaArchivoProgramaAsync(ByVal archivo As String, ByVal userState As Object)
            If (Me.descargaArchivoProgramaOperationCompleted Is Nothing) Then
                Me.descargaArchivoProgramaOperationCompleted = AddressOf Me.OndescargaArchivoProgramaOperationCompleted
            End If
            Me.InvokeAsync("descargaArchivoPrograma", New Object() {archivo}, Me.descargaArchivoProgramaOperationCompleted, userState)
        End Sub
        
        Private Sub OndescargaArchivoProgramaOperationCompleted(ByVal arg As Object)
            If (Not (Me.descargaArchivoProgramaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent descargaArchivoProgramaCompleted(Me, New descargaArchivoProgramaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Exposes the base CancelAsync publicly. It cancels the pending asynchronous call started
        ''' with the same userState, and that operation's Completed event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats a URL as local only when its host is localhost, compared without regard to case,
        ''' and its port is 1024 or higher. Nothing and the empty string count as not local.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' System.Uri throws for a string that is not an absolute URI, so a malformed URL in
            ' settings fails here, during construction.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Example: localhost with port 8080 gives True. The same host on port 80 gives False,
            ' as does any other host on port 8080.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Data record returned by the listing operations. All three values travel as strings,
    ''' including the date and the size, so callers must parse them before doing any arithmetic or
    ''' comparison.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.4016"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Archivo
        
        ''' <summary>
        ''' Backing fields for the three properties. The XML serializer fills them through the
        ''' public setters.
        ''' </summary>
        Private nombreField As String
        
        Private fechaField As String
        
        Private tamanyoField As String
        
        Public Property Nombre() As String
            Get
                Return Me.nombreField
            End Get
            Set
                Me.nombreField = value
            End Set
        End Property
        
        Public Property Fecha() As String
            Get
                Return Me.fechaField
            End Get
            Set
                Me.fechaField = value
            End Set
        End Property
        
        Public Property Tamanyo() As String
            Get
                Return Me.tamanyoField
            End Get
            Set
                Me.tamanyoField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ListadoFicherosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly creates these arguments. The results array is kept
        ''' as received, and its first element is the operation's return value.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' RaiseExceptionIfNecessary throws if the call failed or was cancelled, so Result is
        ''' readable only after a successful completion. Check Error and Cancelled first to avoid
        ''' the exception.
        ''' </summary>
        Public ReadOnly Property Result() As Archivo()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Archivo())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ListadoFicherosProgramaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Behaves like the Result property above. The Archivo array is read from the first results
        ''' element only after the error and cancellation checks pass.
        ''' </summary>
        Public ReadOnly Property Result() As Archivo()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Archivo())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class descargaArchivoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returns the downloaded bytes as decoded from the response. It throws in the same way as
        ''' the other Result properties when the call failed or was cancelled.
        ''' </summary>
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class descargaArchivoProgramaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Same checks as the other Result properties, then returns the bytes from the second
        ''' download operation.
        ''' </summary>
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Each delegate types the handler for one Completed event, with this proxy as sender and that
    ''' operation's argument class as e.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016")>  _
    Public Delegate Sub ListadoFicherosCompletedEventHandler(ByVal sender As Object, ByVal e As ListadoFicherosCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016")>  _
    Public Delegate Sub ListadoFicherosProgramaCompletedEventHandler(ByVal sender As Object, ByVal e As ListadoFicherosProgramaCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016")>  _
    Public Delegate Sub descargaArchivoCompletedEventHandler(ByVal sender As Object, ByVal e As descargaArchivoCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016")>  _
    Public Delegate Sub descargaArchivoProgramaCompletedEventHandler(ByVal sender As Object, ByVal e As descargaArchivoProgramaCompletedEventArgs)
    
End Namespace
