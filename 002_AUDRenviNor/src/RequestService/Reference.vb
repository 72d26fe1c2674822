' A SOAP client proxy for a web service, inheriting the framework's SoapHttpClientProtocol. Most
' of its fourteen operations send one XML node, and each operation comes in three forms. The
' blocking form calls Invoke and unpacks the results array. The async pair starts InvokeAsync with
' a cached callback. A private completion handler wraps the framework's InvokeCompletedEventArgs
' in an operation-specific args type and raises a public event. The constructor reads the endpoint
' from application settings, and the shadowed Url and UseDefaultCredentials properties share a
' flag that decides whether moving off a localhost endpoint turns default credentials back off.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RequestService
    
    ''' <summary>
    ''' The binding namespace here is repeated in every method's SOAP action and request/response
    ''' namespaces below, so a namespace change on the service side has to be mirrored in all of
    ''' them. DebuggerStepThrough makes the debugger step over these members unless a breakpoint
    ''' sits inside one.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these fourteen delegate fields stays Nothing until the first async call of its
        ''' operation, which points it at the matching private completion handler. Later async calls
        ''' reuse that delegate instead of creating a new one each time.
        ''' </summary>
        Private HelloWorldOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SaveRequestSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateRequestSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SaveDownloadSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SaveRecordPackageSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SavePackageBackSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ExistRequestSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetRequestSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDownloadSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetClientSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetPackageBackSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetFilePackageBackSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FindDownloadsSATOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TestOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the credentials setting counts as decided, either by a caller or by the
        ''' constructor for a non-local endpoint. While it is False, the Url setter may switch
        ''' default credentials off when the endpoint moves away from a local address.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter below, not straight to the base. If the base
            ' URL is still unset here, IsLocalFileSystemWebService returns False for it and the
            ' setter only stores the value.
            Me.Url = My.MySettings.Default.AUD_RenviNor_RequestService_Service
            ' A local endpoint, such as localhost on port 8080, gets default credentials turned on
            ' provisionally.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must come after the previous line. The shadowed UseDefaultCredentials setter has
                ' just set the flag to True, and resetting it marks the choice as automatic, so a
                ' later switch to a remote URL can undo it.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint the credentials setting is treated as already decided, so
                ' later Url changes never alter it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base property so that changing the endpoint can also undo the automatic
        ''' credentials choice made in the constructor.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the old URL is local, no caller has set
                ' credentials, and the new URL is not local. Example: constructed with
                ' localhost:8080, then set to a remote host on port 80, default credentials go
                ' back to False. Set instead to localhost:9000, they stay True.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' Assigned only after the check, because the check reads the old endpoint from
                ' MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the value was chosen explicitly. This
        ''' exempts it from the automatic reset in the Url setter, whatever endpoints are set
        ''' afterwards.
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
        ''' Each event is raised only by its operation's private completion handler once the
        ''' matching Async call finishes, with the caller's userState carried in the args. A handler
        ''' attached after completion does not see that call.
        ''' </summary>
        Public Event HelloWorldCompleted As HelloWorldCompletedEventHandler
        
        Public Event SaveRequestSATCompleted As SaveRequestSATCompletedEventHandler
        
        Public Event UpdateRequestSATCompleted As UpdateRequestSATCompletedEventHandler
        
        Public Event SaveDownloadSATCompleted As SaveDownloadSATCompletedEventHandler
        
        Public Event SaveRecordPackageSATCompleted As SaveRecordPackageSATCompletedEventHandler
        
        Public Event SavePackageBackSATCompleted As SavePackageBackSATCompletedEventHandler
        
        Public Event ExistRequestSATCompleted As ExistRequestSATCompletedEventHandler
        
        Public Event GetRequestSATCompleted As GetRequestSATCompletedEventHandler
        
        Public Event GetDownloadSATCompleted As GetDownloadSATCompletedEventHandler
        
        Public Event GetClientSATCompleted As GetClientSATCompletedEventHandler
        
        Public Event GetPackageBackSATCompleted As GetPackageBackSATCompletedEventHandler
        
        Public Event GetFilePackageBackSATCompleted As GetFilePackageBackSATCompletedEventHandler
        
        Public Event FindDownloadsSATCompleted As FindDownloadsSATCompletedEventHandler
        
        Public Event TestCompleted As TestCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped style: the method name becomes the request wrapper element and
        ''' each parameter name becomes a child element. Renaming a method or parameter therefore
        ''' changes what is sent on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HelloWorld", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld() As String
            ' Invoke looks up this method's SOAP metadata by the name string, so the string must
            ' match the method name exactly. With no parameters an empty array is sent, and
            ' results(0) holds the decoded return value.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as the state, so the call cannot be singled out later by CancelAsync.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync()
            Me.HelloWorldAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState object comes back unchanged in the completed event args and is the key
        ''' CancelAsync takes. The base class rejects a second call that reuses a non-Nothing
        ''' userState still in use by a running call.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync(ByVal userState As Object)
            ' Lazy creation of the cached callback described at the field declarations.
            If (Me.HelloWorldOperationCompleted Is Nothing) Then
                Me.HelloWorldOperationCompleted = AddressOf Me.OnHelloWorldOperationCompleted
            End If
            ' Returns at once. The reply, a fault or a cancellation is delivered later through
            ' OnHelloWorldOperationCompleted.
            Me.InvokeAsync("HelloWorld", New Object(-1) {}, Me.HelloWorldOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' HelloWorldCompletedEvent is the hidden backing field Visual Basic creates for the
        ''' HelloWorldCompleted event. It is Nothing when no handler is attached, and then the
        ''' outcome is dropped without building event args.
        ''' </summary>
        Private Sub OnHelloWorldOperationCompleted(ByVal arg As Object)
            If (Not (Me.HelloWorldCompletedEvent) Is Nothing) Then
                ' The argument is the InvokeCompletedEventArgs the base class hands to the
                ' callback. Results, Error and Cancelled are all passed on so a handler can tell a
                ' fault or cancellation from a normal reply.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent HelloWorldCompleted(Me, New HelloWorldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The XML node is written as the content of the request's parameter element, and the reply
        ''' comes back as a plain string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SaveRequestSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SaveRequestSAT(ByVal DocXML As System.Xml.XmlNode) As String
            ' Invoke throws on a SOAP fault or transport error instead of returning. If the reply
            ' carries no value, results(0) is Nothing and CType yields Nothing rather than
            ' failing.
            Dim results() As Object = Me.Invoke("SaveRequestSAT", New Object() {DocXML})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as the state, the same as the other single-argument async
        ''' overloads.
        ''' </summary>
        Public Overloads Sub SaveRequestSATAsync(ByVal DocXML As System.Xml.XmlNode)
            Me.SaveRequestSATAsync(DocXML, Nothing)
        End Sub
        
        Public Overloads Sub SaveRequestSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.SaveRequestSATOperationCompleted Is Nothing) Then
                Me.SaveRequestSATOperationCompleted = AddressOf Me.OnSaveRequestSATOperationCompleted
            End If
            ' The parameter array must list values in the order of the SaveRequestSAT signature,
            ' because the base class matches them to parameters by position.
            Me.InvokeAsync("SaveRequestSAT", New Object() {DocXML}, Me.SaveRequestSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnSaveRequestSATOperationCompleted(ByVal arg As Object)
            ' Dispatches to SaveRequestSATCompleted only when a handler is attached, as in the
            ' HelloWorld handler.
            If (Not (Me.SaveRequestSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SaveRequestSATCompleted(Me, New SaveRequestSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same signature and reply type as SaveRequestSAT. Only the SOAP action and wrapper
        ''' element differ, and those are what the service uses to pick the operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UpdateRequestSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateRequestSAT(ByVal DocXML As System.Xml.XmlNode) As String
            ' The name string and the method name must change together. Otherwise Invoke cannot
            ' find this method's metadata.
            Dim results() As Object = Me.Invoke("UpdateRequestSAT", New Object() {DocXML})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub UpdateRequestSATAsync(ByVal DocXML As System.Xml.XmlNode)
            Me.UpdateRequestSATAsync(DocXML, Nothing)
        End Sub
        
        Public Overloads Sub UpdateRequestSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.UpdateRequestSATOperationCompleted Is Nothing) Then
                Me.UpdateRequestSATOperationCompleted = AddressOf Me.OnUpdateRequestSATOperationCompleted
            End If
            ' Uses its own cached callback, so completions of UpdateRequestSAT never reach the
            ' SaveRequestSAT event even when both run at once.
            Me.InvokeAsync("UpdateRequestSAT", New Object() {DocXML}, Me.UpdateRequestSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateRequestSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateRequestSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateRequestSATCompleted(Me, New UpdateRequestSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Another single-node operation with a string reply. Only its action and wrapper name set
        ''' it apart from its neighbours.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SaveDownloadSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SaveDownloadSAT(ByVal DocXML As System.Xml.XmlNode) As String
            ' Faults surface here as exceptions from Invoke, while the async form reports them
            ' through the Error property of the event args.
            Dim results() As Object = Me.Invoke("SaveDownloadSAT", New Object() {DocXML})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub SaveDownloadSATAsync(ByVal DocXML As System.Xml.XmlNode)
            Me.SaveDownloadSATAsync(DocXML, Nothing)
        End Sub
        
        Public Overloads Sub SaveDownloadSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.SaveDownloadSATOperationCompleted Is Nothing) Then
                Me.SaveDownloadSATOperationCompleted = AddressOf Me.OnSaveDownloadSATOperationCompleted
            End If
            Me.InvokeAsync("SaveDownloadSAT", New Object() {DocXML}, Me.SaveDownloadSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnSaveDownloadSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.SaveDownloadSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SaveDownloadSATCompleted(Me, New SaveDownloadSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same single-node shape. The service tells this operation apart from the other record
        ''' calls solely by its SOAP action.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SaveRecordPackageSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SaveRecordPackageSAT(ByVal DocXML As System.Xml.XmlNode) As String
            Dim results() As Object = Me.Invoke("SaveRecordPackageSAT", New Object() {DocXML})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub SaveRecordPackageSATAsync(ByVal DocXML As System.Xml.XmlNode)
            Me.SaveRecordPackageSATAsync(DocXML, Nothing)
        End Sub
        
        Public Overloads Sub SaveRecordPackageSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.SaveRecordPackageSATOperationCompleted Is Nothing) Then
                Me.SaveRecordPackageSATOperationCompleted = AddressOf Me.OnSaveRecordPackageSATOperationCompleted
            End If
            ' A running call keeps its place in the base class until its callback fires, which is
            ' what the duplicate-userState check relies on.
            Me.InvokeAsync("SaveRecordPackageSAT", New Object() {DocXML}, Me.SaveRecordPackageSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnSaveRecordPackageSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.SaveRecordPackageSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SaveRecordPackageSATCompleted(Me, New SaveRecordPackageSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The only operation with a second argument. The byte array is sent as base64Binary text,
        ''' which grows it by a third: 3 bytes become 4 characters, so a 3 MB package travels as
        ''' about 4 MB.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SavePackageBackSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SavePackageBackSAT(ByVal DocXML As System.Xml.XmlNode, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal content() As Byte) As String
            ' DocXML and content go in signature order. Swapping them would send the node where
            ' the bytes belong.
            Dim results() As Object = Me.Invoke("SavePackageBackSAT", New Object() {DocXML, content})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub SavePackageBackSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal content() As Byte)
            Me.SavePackageBackSATAsync(DocXML, content, Nothing)
        End Sub
        
        Public Overloads Sub SavePackageBackSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal content() As Byte, ByVal userState As Object)
            If (Me.SavePackageBackSATOperationCompleted Is Nothing) Then
                Me.SavePackageBackSATOperationCompleted = AddressOf Me.OnSavePackageBackSATOperationCompleted
            End If
            ' The async form carries the same two values in the same order as the blocking call.
            Me.InvokeAsync("SavePackageBackSAT", New Object() {DocXML, content}, Me.SavePackageBackSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnSavePackageBackSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.SavePackageBackSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SavePackageBackSATCompleted(Me, New SavePackageBackSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The answer comes back as a string, not a Boolean, so any yes/no meaning has to be read
        ''' from the text the service returns.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ExistRequestSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ExistRequestSAT(ByVal DocXML As System.Xml.XmlNode) As String
            ' An exception from Invoke here means the call itself failed, not that the service
            ' answered in the negative.
            Dim results() As Object = Me.Invoke("ExistRequestSAT", New Object() {DocXML})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ExistRequestSATAsync(ByVal DocXML As System.Xml.XmlNode)
            Me.ExistRequestSATAsync(DocXML, Nothing)
        End Sub
        
        Public Overloads Sub ExistRequestSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.ExistRequestSATOperationCompleted Is Nothing) Then
                Me.ExistRequestSATOperationCompleted = AddressOf Me.OnExistRequestSATOperationCompleted
            End If
            Me.InvokeAsync("ExistRequestSAT", New Object() {DocXML}, Me.ExistRequestSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnExistRequestSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.ExistRequestSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ExistRequestSATCompleted(Me, New ExistRequestSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Single-node lookup whose whole reply arrives as one string. Any structure in it has to
        ''' be parsed by the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetRequestSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRequestSAT(ByVal DocXML As System.Xml.XmlNode) As String
            Dim results() As Object = Me.Invoke("GetRequestSAT", New Object() {DocXML})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetRequestSATAsync(ByVal DocXML As System.Xml.XmlNode)
            Me.GetRequestSATAsync(DocXML, Nothing)
        End Sub
        
        Public Overloads Sub GetRequestSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.GetRequestSATOperationCompleted Is Nothing) Then
                Me.GetRequestSATOperationCompleted = AddressOf Me.OnGetRequestSATOperationCompleted
            End If
            Me.InvokeAsync("GetRequestSAT", New Object() {DocXML}, Me.GetRequestSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetRequestSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetRequestSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetRequestSATCompleted(Me, New GetRequestSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Follows the same pattern: XML node in, string out, with matching async overloads and
        ''' event.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDownloadSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDownloadSAT(ByVal DocXML As System.Xml.XmlNode) As String
            Dim results() As Object = Me.Invoke("GetDownloadSAT", New Object() {DocXML})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetDownloadSATAsync(ByVal DocXML As System.Xml.XmlNode)
            Me.GetDownloadSATAsync(DocXML, Nothing)
        End Sub
        
        Public Overloads Sub GetDownloadSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.GetDownloadSATOperationCompleted Is Nothing) Then
                Me.GetDownloadSATOperationCompleted = AddressOf Me.OnGetDownloadSATOperationCompleted
            End If
            Me.InvokeAsync("GetDownloadSAT", New Object() {DocXML}, Me.GetDownloadSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDownloadSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDownloadSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDownloadSATCompleted(Me, New GetDownloadSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape again. Only the action and wrapper element distinguish it on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetClientSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetClientSAT(ByVal DocXML As System.Xml.XmlNode) As String
            Dim results() As Object = Me.Invoke("GetClientSAT", New Object() {DocXML})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetClientSATAsync(ByVal DocXML As System.Xml.XmlNode)
            Me.GetClientSATAsync(DocXML, Nothing)
        End Sub
        
        Public Overloads Sub GetClientSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.GetClientSATOperationCompleted Is Nothing) Then
                Me.GetClientSATOperationCompleted = AddressOf Me.OnGetClientSATOperationCompleted
            End If
            Me.InvokeAsync("GetClientSAT", New Object() {DocXML}, Me.GetClientSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetClientSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetClientSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetClientSATCompleted(Me, New GetClientSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns a string, unlike GetFilePackageBackSAT below, which returns raw bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetPackageBackSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPackageBackSAT(ByVal DocXML As System.Xml.XmlNode) As String
            Dim results() As Object = Me.Invoke("GetPackageBackSAT", New Object() {DocXML})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetPackageBackSATAsync(ByVal DocXML As System.Xml.XmlNode)
            Me.GetPackageBackSATAsync(DocXML, Nothing)
        End Sub
        
        Public Overloads Sub GetPackageBackSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.GetPackageBackSATOperationCompleted Is Nothing) Then
                Me.GetPackageBackSATOperationCompleted = AddressOf Me.OnGetPackageBackSATOperationCompleted
            End If
            Me.InvokeAsync("GetPackageBackSAT", New Object() {DocXML}, Me.GetPackageBackSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetPackageBackSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetPackageBackSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetPackageBackSATCompleted(Me, New GetPackageBackSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The only operation that returns bytes and the only one with a ByRef parameter. ErrorMssg
        ''' is both sent with the request and read back from the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetFilePackageBackSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFilePackageBackSAT(ByVal DocXML As System.Xml.XmlNode, ByRef ErrorMssg As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The current ErrorMssg value is sent along. In the reply, results(0) is the decoded
            ' byte array and results(1) is the returned message.
            Dim results() As Object = Me.Invoke("GetFilePackageBackSAT", New Object() {DocXML, ErrorMssg})
            ' Written back before returning, so the caller gets the message even when the returned
            ' array is Nothing.
            ErrorMssg = CType(results(1),String)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The async form takes ErrorMssg ByVal, so the returned message is never written to the
        ''' caller's variable. It is available only through the completed event args.
        ''' </summary>
        Public Overloads Sub GetFilePackageBackSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal ErrorMssg As String)
            Me.GetFilePackageBackSATAsync(DocXML, ErrorMssg, Nothing)
        End Sub
        
        Public Overloads Sub GetFilePackageBackSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal ErrorMssg As String, ByVal userState As Object)
            If (Me.GetFilePackageBackSATOperationCompleted Is Nothing) Then
                Me.GetFilePackageBackSATOperationCompleted = AddressOf Me.OnGetFilePackageBackSATOperationCompleted
            End If
            Me.InvokeAsync("GetFilePackageBackSAT", New Object() {DocXML, ErrorMssg}, Me.GetFilePackageBackSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetFilePackageBackSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetFilePackageBackSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results holds the same two entries as in the blocking call: the bytes at index 0
                ' and the message at index 1.
                RaiseEvent GetFilePackageBackSATCompleted(Me, New GetFilePackageBackSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Single-node operation returning a string, with the same async and event plumbing as the
        ''' others.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FindDownloadsSAT", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FindDownloadsSAT(ByVal DocXML As System.Xml.XmlNode) As String
            Dim results() As Object = Me.Invoke("FindDownloadsSAT", New Object() {DocXML})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub FindDownloadsSATAsync(ByVal DocXML As System.Xml.XmlNode)
            Me.FindDownloadsSATAsync(DocXML, Nothing)
        End Sub
        
        Public Overloads Sub FindDownloadsSATAsync(ByVal DocXML As System.Xml.XmlNode, ByVal userState As Object)
            If (Me.FindDownloadsSATOperationCompleted Is Nothing) Then
                Me.FindDownloadsSATOperationCompleted = AddressOf Me.OnFindDownloadsSATOperationCompleted
            End If
            Me.InvokeAsync("FindDownloadsSAT", New Object() {DocXML}, Me.FindDownloadsSATOperationCompleted, userState)
        End Sub
        
        Private Sub OnFindDownloadsSATOperationCompleted(ByVal arg As Object)
            If (Not (Me.FindDownloadsSATCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FindDownloadsSATCompleted(Me, New FindDownloadsSATCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no arguments, like HelloWorld, so an empty parameter array is sent and only the
        ''' reply string matters.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Test", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Test() As String
            Dim results() As Object = Me.Invoke("Test", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub TestAsync()
            Me.TestAsync(Nothing)
        End Sub
        
        Public Overloads Sub TestAsync(ByVal userState As Object)
            If (Me.TestOperationCompleted Is Nothing) Then
                Me.TestOperationCompleted = AddressOf Me.OnTestOperationCompleted
            End If
            ' Shares the base class's bookkeeping with every other async call on this instance, so
            ' the duplicate-userState rule applies across operations.
            Me.InvokeAsync("Test", New Object(-1) {}, Me.TestOperationCompleted, userState)
        End Sub
        
        Private Sub OnTestOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestCompleted(Me, New TestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows only to expose the base method. Pass the same userState object given to one of
        ''' the Async calls; with Nothing there is no call to single out.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for a URL whose host is localhost, in any letter case, and whose port
        ''' is 1024 or higher. The constructor and Url setter use it to decide when default
        ''' credentials are switched on automatically.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or the empty string returns False before any parsing is tried.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri throws UriFormatException for a relative or malformed string, so the
            ' configured endpoint and any assigned Url must be absolute.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
