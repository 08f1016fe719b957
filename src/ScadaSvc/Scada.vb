' Wraps a remote SOAP 1.2 service as a .NET client class. Its operations cover validation,
' instrument and attribute queries, section-by-section data reads, firmware update control and
' progress polling, device reboot, and client flags and messages. Each operation has a blocking
' method that calls Invoke and casts the returned object array, plus a pair of Async overloads
' that call InvokeAsync and later raise a matching Completed event. The class holds little state
' of its own: the endpoint URL, a flag that records whether default credentials were chosen by a
' caller, and completion callbacks that are created on first use and then reused. The constructor
' reads the URL from application settings and picks the credential mode from whether that URL
' points at a local high port.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ScadaSvc
    
    ''' <summary>
    ''' A client proxy built on SoapHttpClientProtocol, which supplies XML serialization, HTTP
    ''' transport, Invoke and InvokeAsync. The attributes make the debugger step over these members,
    ''' open the class in code view rather than as a designer surface, and tie the SOAP methods
    ''' below to the named binding. The wire shape of every operation comes from the method-level
    ''' attributes. Where a parameter has no explicit element name (pos, addr, len, increment,
    ''' bytes, address, value, modeReboot, in), the element name is the parameter name, so renaming
    ''' such a parameter changes the messages sent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Scada", [Namespace]:="http://www.scalevendor.example/VM25/scada2011/Scada.wsdl")>  _
    Public Class Scada
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each SendOrPostCallback field in this block stays Nothing until the first Async call of
        ''' its operation. That call stores a delegate to the matching private
        ''' On...OperationCompleted handler, and later calls pass the same delegate to InvokeAsync.
        ''' The base class calls the delegate with an InvokeCompletedEventArgs once the reply, a
        ''' fault or a cancellation ends the call.
        ''' </summary>
        Private UploadFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ValidateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PreValidateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsValidatedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsPreValidatedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetInstrumentOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAttributeLongOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAttributeStringOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetHashOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetCurrentSectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SectionsCountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetSectionInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetSectionBytesCountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetCurrentByteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetTotalBytesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EofOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetSectionDataOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RebootDeviceOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateSetFixOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FixFirmwareOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EraseEEPromOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateStartOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateStopOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' UpdateAbort and UpdateAbortReset are one-way operations, yet they still get a callback
        ''' field. InvokeAsync reports when the request has been handed over, even though no reply
        ''' body is expected.
        ''' </summary>
        Private UpdateAbortOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateAbortResetOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsUpdateIdleOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsUpdateCompletedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsErasingSectorOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUpdateProgressFractionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUpdateLastAddressOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUpdatePrevAddressOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUpdateStateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsUpdateInProgressOperationCompleted As System.Threading.SendOrPostCallback
        
        Private QueryFirmwareValidOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUpdateAbortionCauseOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetUpdateAbortionLastErrorOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetClientFlagOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetClientFlagOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetClientMessagesOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' After construction this is False only when the constructor switched default credentials
        ''' on for a local endpoint and no caller has assigned UseDefaultCredentials since. It
        ''' becomes True on any such assignment, or at construction when the URL is not local. The
        ''' Url setter reads it to decide whether it may undo the constructor's automatic choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The order of steps matters. SOAP 1.2 is chosen first, then the URL is assigned through
        ''' the shadowed Url property, and only then is the credential mode decided, because that
        ''' decision tests the URL just assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Selects SOAP 1.2 envelopes, with their application/soap+xml content type, for every
            ' call made through this instance unless a caller changes SoapVersion afterwards.
            Me.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12
            ' The endpoint comes from the application's settings, so changing that setting points
            ' every new instance at another server without touching this class. Assigning Me.Url
            ' here runs the shadowed setter below, not the base property directly; at this point
            ' the previous base URL is not yet a localhost one, so the setter leaves credentials
            ' alone.
            Me.Url = My.MySettings.Default.CymeLio_WebReference_Scada
            ' Only a host named localhost on port 1024 or above counts as local. For example,
            ' localhost on port 8080 takes this branch, while localhost on the default HTTP port
            ' 80 takes the Else branch.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Going through the shadowed property sets the explicit flag to True, so the next
                ' line clears it again. The default credentials are then recorded as the
                ' constructor's own choice, which the Url setter may revert once the endpoint
                ' moves off the local machine.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the credential setting keeps the base class default and
                ' is flagged as explicit. From then on, Url changes on this instance do not alter
                ' UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Declared Shadows, not Overrides, so the extra credential handling runs only when the
        ''' property is reached through a reference typed as this class. Code that holds the object
        ''' as SoapHttpClientProtocol or another base type sets the base Url directly and skips this
        ''' logic.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold for default credentials to be turned off: the
                ' current URL is local, no caller has made an explicit credential choice, and the
                ' new URL is not local. Example: an instance built for localhost on port 8080 and
                ' then pointed at a remote host drops default credentials. Moving it from
                ' localhost 8080 to localhost 9090 leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the explicit flag stays False. Going
                    ' through the shadowed setter would record this automatic change as a caller's
                    ' decision.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The URL is replaced only after the check, because the check needs the old value
                ' still held in MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed for the same reason as Url. Reads pass straight through, but any assignment
        ''' through this class, True or False, counts as an explicit decision.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once this flag is True, the Url setter no longer changes credentials on this
                ' instance; only the constructor ever sets it back to False.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event fires once for each finished Async call of its operation, from the
        ''' private On...OperationCompleted handler. It carries the result data when the operation
        ''' has any, the error, the cancelled flag and the caller's userState. The blocking methods
        ''' do not raise these events.
        ''' </summary>
        Public Event UploadFileCompleted As UploadFileCompletedEventHandler
        
        Public Event ValidateCompleted As ValidateCompletedEventHandler
        
        Public Event PreValidateCompleted As PreValidateCompletedEventHandler
        
        Public Event IsValidatedCompleted As IsValidatedCompletedEventHandler
        
        Public Event IsPreValidatedCompleted As IsPreValidatedCompletedEventHandler
        
        Public Event GetInstrumentCompleted As GetInstrumentCompletedEventHandler
        
        Public Event GetVersionCompleted As GetVersionCompletedEventHandler
        
        Public Event GetAttributeLongCompleted As GetAttributeLongCompletedEventHandler
        
        Public Event GetAttributeStringCompleted As GetAttributeStringCompletedEventHandler
        
        Public Event GetHashCompleted As GetHashCompletedEventHandler
        
        Public Event GetCurrentSectionCompleted As GetCurrentSectionCompletedEventHandler
        
        Public Event SectionsCountCompleted As SectionsCountCompletedEventHandler
        
        Public Event GetSectionInfoCompleted As GetSectionInfoCompletedEventHandler
        
        Public Event GetSectionBytesCountCompleted As GetSectionBytesCountCompletedEventHandler
        
        Public Event GetCurrentByteCompleted As GetCurrentByteCompletedEventHandler
        
        Public Event GetTotalBytesCompleted As GetTotalBytesCompletedEventHandler
        
        Public Event EofCompleted As EofCompletedEventHandler
        
        Public Event GetSectionDataCompleted As GetSectionDataCompletedEventHandler
        
        Public Event RebootDeviceCompleted As RebootDeviceCompletedEventHandler
        
        Public Event UpdateSetFixCompleted As UpdateSetFixCompletedEventHandler
        
        Public Event FixFirmwareCompleted As FixFirmwareCompletedEventHandler
        
        Public Event EraseEEPromCompleted As EraseEEPromCompletedEventHandler
        
        Public Event UpdateStartCompleted As UpdateStartCompletedEventHandler
        
        Public Event UpdateStopCompleted As UpdateStopCompletedEventHandler
        
        ''' <summary>
        ''' UpdateAbortCompleted and UpdateAbortResetCompleted are raised with plain
        ''' AsyncCompletedEventArgs, because their one-way operations produce no result to hand
        ''' over.
        ''' </summary>
        Public Event UpdateAbortCompleted As UpdateAbortCompletedEventHandler
        
        Public Event UpdateAbortResetCompleted As UpdateAbortResetCompletedEventHandler
        
        Public Event IsUpdateIdleCompleted As IsUpdateIdleCompletedEventHandler
        
        ''' <summary>
        ''' The doubled word in IsUpdateCompletedCompleted comes from adding the Completed suffix to
        ''' the operation name IsUpdateCompleted. It is the event for that query, not a separate
        ''' state.
        ''' </summary>
        Public Event IsUpdateCompletedCompleted As IsUpdateCompletedCompletedEventHandler
        
        Public Event IsErasingSectorCompleted As IsErasingSectorCompletedEventHandler
        
        Public Event GetUpdateProgressFractionCompleted As GetUpdateProgressFractionCompletedEventHandler
        
        Public Event GetUpdateLastAddressCompleted As GetUpdateLastAddressCompletedEventHandler
        
        Public Event GetUpdatePrevAddressCompleted As GetUpdatePrevAddressCompletedEventHandler
        
        Public Event GetUpdateStateCompleted As GetUpdateStateCompletedEventHandler
        
        Public Event IsUpdateInProgressCompleted As IsUpdateInProgressCompletedEventHandler
        
        Public Event QueryFirmwareValidCompleted As QueryFirmwareValidCompletedEventHandler
        
        Public Event GetUpdateAbortionCauseCompleted As GetUpdateAbortionCauseCompletedEventHandler
        
        Public Event GetUpdateAbortionLastErrorCompleted As GetUpdateAbortionLastErrorCompletedEventHandler
        
        Public Event GetClientFlagCompleted As GetClientFlagCompletedEventHandler
        
        Public Event SetClientFlagCompleted As SetClientFlagCompletedEventHandler
        
        Public Event GetClientMessagesCompleted As GetClientMessagesCompletedEventHandler
        
        ''' <summary>
        ''' Wrapped, literal document style. The request is one element named after the method in
        ''' the request namespace, holding one unqualified child element per parameter, and the
        ''' reply is a wrapper holding unqualified result elements. The byte array travels as base64
        ''' text. IsNullable lets Nothing be sent as an explicit nil element instead of being left
        ''' out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadFile(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal [in] As Byte()) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            ' Invoke serializes the argument array in parameter order, posts it, and blocks until
            ' the reply is parsed. A SOAP fault surfaces as a SoapException and a transport
            ' failure as a WebException, so a failed upload throws instead of returning False. The
            ' operation name string must match this method's name, because Invoke uses it to find
            ' the SOAP metadata declared on this class.
            Dim results() As Object = Me.Invoke("UploadFile", New Object() {[in]})
            ' In this class, index 0 of the results array holds the return element. Out
            ' parameters, where an operation has them, follow at index 1 and up.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The overload without a userState passes Nothing, so the completion cannot be matched to
        ''' this particular call through its state.
        ''' </summary>
        Public Overloads Sub UploadFileAsync(ByVal [in] As Byte())
            Me.UploadFileAsync([in], Nothing)
        End Sub
        
        Public Overloads Sub UploadFileAsync(ByVal [in] As Byte(), ByVal userState As Object)
            ' The completion delegate is created on the first Async call and kept in the field, so
            ' later calls reuse it instead of building a new one.
            If (Me.UploadFileOperationCompleted Is Nothing) Then
                Me.UploadFileOperationCompleted = AddressOf Me.OnUploadFileOperationCompleted
            End If
            ' Returns at once while the request runs in the background;
            ' OnUploadFileOperationCompleted runs when it ends. The same userState comes back in
            ' the event args, which is how a caller matches overlapping uploads to their outcomes.
            Me.InvokeAsync("UploadFile", New Object() {[in]}, Me.UploadFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the base class's InvokeCompletedEventArgs and repackages it into the
        ''' operation-specific args type before raising the public event.
        ''' </summary>
        Private Sub OnUploadFileOperationCompleted(ByVal arg As Object)
            ' UploadFileCompletedEvent is the hidden delegate field that Visual Basic creates for
            ' the event. With no subscriber, the outcome is dropped without building args, and any
            ' error from the background call is dropped with it.
            If (Not (Me.UploadFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are handed on exactly as the base class
                ' delivered them.
                RaiseEvent UploadFileCompleted(Me, New UploadFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no parameters, so the request wrapper is an empty Validate element. The Boolean
        ''' comes from the result child of the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Validate() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            ' New Object(-1) {} declares an upper bound of -1, which is a zero-length array. It
            ' tells Invoke that there are no parameters to serialize.
            Dim results() As Object = Me.Invoke("Validate", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub ValidateAsync()
            Me.ValidateAsync(Nothing)
        End Sub
        
        Public Overloads Sub ValidateAsync(ByVal userState As Object)
            If (Me.ValidateOperationCompleted Is Nothing) Then
                Me.ValidateOperationCompleted = AddressOf Me.OnValidateOperationCompleted
            End If
            ' The empty argument array must match the parameterless signature, because InvokeAsync
            ' serializes against the metadata of the named method.
            Me.InvokeAsync("Validate", New Object(-1) {}, Me.ValidateOperationCompleted, userState)
        End Sub
        
        Private Sub OnValidateOperationCompleted(ByVal arg As Object)
            If (Not (Me.ValidateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ValidateCompleted(Me, New ValidateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as Validate but names the PreValidate operation. Any required order between
        ''' the two is up to the service: the client forwards each call on its own and remembers
        ''' nothing about earlier ones.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PreValidate() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("PreValidate", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub PreValidateAsync()
            Me.PreValidateAsync(Nothing)
        End Sub
        
        Public Overloads Sub PreValidateAsync(ByVal userState As Object)
            If (Me.PreValidateOperationCompleted Is Nothing) Then
                Me.PreValidateOperationCompleted = AddressOf Me.OnPreValidateOperationCompleted
            End If
            Me.InvokeAsync("PreValidate", New Object(-1) {}, Me.PreValidateOperationCompleted, userState)
        End Sub
        
        Private Sub OnPreValidateOperationCompleted(ByVal arg As Object)
            If (Not (Me.PreValidateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PreValidateCompleted(Me, New PreValidateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A status query that caches nothing, so each read costs a full round trip. A polling loop
        ''' sends one request per iteration.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsValidated() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("IsValidated", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub IsValidatedAsync()
            Me.IsValidatedAsync(Nothing)
        End Sub
        
        Public Overloads Sub IsValidatedAsync(ByVal userState As Object)
            If (Me.IsValidatedOperationCompleted Is Nothing) Then
                Me.IsValidatedOperationCompleted = AddressOf Me.OnIsValidatedOperationCompleted
            End If
            Me.InvokeAsync("IsValidated", New Object(-1) {}, Me.IsValidatedOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsValidatedOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsValidatedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsValidatedCompleted(Me, New IsValidatedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsPreValidated() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("IsPreValidated", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub IsPreValidatedAsync()
            Me.IsPreValidatedAsync(Nothing)
        End Sub
        
        Public Overloads Sub IsPreValidatedAsync(ByVal userState As Object)
            If (Me.IsPreValidatedOperationCompleted Is Nothing) Then
                Me.IsPreValidatedOperationCompleted = AddressOf Me.OnIsPreValidatedOperationCompleted
            End If
            Me.InvokeAsync("IsPreValidated", New Object(-1) {}, Me.IsPreValidatedOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsPreValidatedOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsPreValidatedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsPreValidatedCompleted(Me, New IsPreValidatedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns the result element's text. CType turns an Object that is Nothing into a Nothing
        ''' String, so a missing result arrives as Nothing rather than raising an exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetInstrument() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            Dim results() As Object = Me.Invoke("GetInstrument", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetInstrumentAsync()
            Me.GetInstrumentAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetInstrumentAsync(ByVal userState As Object)
            If (Me.GetInstrumentOperationCompleted Is Nothing) Then
                Me.GetInstrumentOperationCompleted = AddressOf Me.OnGetInstrumentOperationCompleted
            End If
            Me.InvokeAsync("GetInstrument", New Object(-1) {}, Me.GetInstrumentOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetInstrumentOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetInstrumentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetInstrumentCompleted(Me, New GetInstrumentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The version string is returned as received; the client does no parsing or comparison of
        ''' it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetVersion() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            Dim results() As Object = Me.Invoke("GetVersion", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetVersionAsync()
            Me.GetVersionAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetVersionAsync(ByVal userState As Object)
            If (Me.GetVersionOperationCompleted Is Nothing) Then
                Me.GetVersionOperationCompleted = AddressOf Me.OnGetVersionOperationCompleted
            End If
            Me.InvokeAsync("GetVersion", New Object(-1) {}, Me.GetVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetVersionCompleted(Me, New GetVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The parameter travels in an element named attr-name, which is not a legal Visual Basic
        ''' identifier, hence the explicit mapping. Renaming attrname in code leaves the wire
        ''' unchanged. The result is an unsigned 32-bit value, so anything from 0 to 4294967295
        ''' comes through without sign problems.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAttributeLong(<System.Xml.Serialization.XmlElementAttribute("attr-name", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal attrname As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> UInteger
            ' A one-element argument array; position 0 lines up with the only parameter.
            Dim results() As Object = Me.Invoke("GetAttributeLong", New Object() {attrname})
            Return CType(results(0),UInteger)
        End Function
        
        ''' <summary>
        ''' The attribute name is placed in the argument array when the call is queued. Strings are
        ''' immutable, so changing the caller's variable afterwards does not alter the request.
        ''' </summary>
        Public Overloads Sub GetAttributeLongAsync(ByVal attrname As String)
            Me.GetAttributeLongAsync(attrname, Nothing)
        End Sub
        
        Public Overloads Sub GetAttributeLongAsync(ByVal attrname As String, ByVal userState As Object)
            If (Me.GetAttributeLongOperationCompleted Is Nothing) Then
                Me.GetAttributeLongOperationCompleted = AddressOf Me.OnGetAttributeLongOperationCompleted
            End If
            Me.InvokeAsync("GetAttributeLong", New Object() {attrname}, Me.GetAttributeLongOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAttributeLongOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAttributeLongCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAttributeLongCompleted(Me, New GetAttributeLongCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Uses the same attr-name request element as GetAttributeLong, but the reply is text.
        ''' Which names are accepted by either operation is decided by the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAttributeString(<System.Xml.Serialization.XmlElementAttribute("attr-name", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal attrname As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            Dim results() As Object = Me.Invoke("GetAttributeString", New Object() {attrname})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetAttributeStringAsync(ByVal attrname As String)
            Me.GetAttributeStringAsync(attrname, Nothing)
        End Sub
        
        Public Overloads Sub GetAttributeStringAsync(ByVal attrname As String, ByVal userState As Object)
            If (Me.GetAttributeStringOperationCompleted Is Nothing) Then
                Me.GetAttributeStringOperationCompleted = AddressOf Me.OnGetAttributeStringOperationCompleted
            End If
            Me.InvokeAsync("GetAttributeString", New Object() {attrname}, Me.GetAttributeStringOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAttributeStringOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAttributeStringCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAttributeStringCompleted(Me, New GetAttributeStringCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The hash is passed through as a string; the client does not check it against anything.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetHash() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            Dim results() As Object = Me.Invoke("GetHash", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetHashAsync()
            Me.GetHashAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetHashAsync(ByVal userState As Object)
            If (Me.GetHashOperationCompleted Is Nothing) Then
                Me.GetHashOperationCompleted = AddressOf Me.OnGetHashOperationCompleted
            End If
            Me.InvokeAsync("GetHash", New Object(-1) {}, Me.GetHashOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetHashOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetHashCompleted(Me, New GetHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A signed Integer result, so negative values from the service are passed through
        ''' unchanged.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCurrentSection() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Integer
            Dim results() As Object = Me.Invoke("GetCurrentSection", New Object(-1) {})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetCurrentSectionAsync()
            Me.GetCurrentSectionAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetCurrentSectionAsync(ByVal userState As Object)
            If (Me.GetCurrentSectionOperationCompleted Is Nothing) Then
                Me.GetCurrentSectionOperationCompleted = AddressOf Me.OnGetCurrentSectionOperationCompleted
            End If
            Me.InvokeAsync("GetCurrentSection", New Object(-1) {}, Me.GetCurrentSectionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetCurrentSectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetCurrentSectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetCurrentSectionCompleted(Me, New GetCurrentSectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns the section count as a signed Integer, read fresh from the service on each call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SectionsCount() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Integer
            Dim results() As Object = Me.Invoke("SectionsCount", New Object(-1) {})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub SectionsCountAsync()
            Me.SectionsCountAsync(Nothing)
        End Sub
        
        Public Overloads Sub SectionsCountAsync(ByVal userState As Object)
            If (Me.SectionsCountOperationCompleted Is Nothing) Then
                Me.SectionsCountOperationCompleted = AddressOf Me.OnSectionsCountOperationCompleted
            End If
            Me.InvokeAsync("SectionsCount", New Object(-1) {}, Me.SectionsCountOperationCompleted, userState)
        End Sub
        
        Private Sub OnSectionsCountOperationCompleted(ByVal arg As Object)
            If (Not (Me.SectionsCountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SectionsCountCompleted(Me, New SectionsCountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Only pos is sent. addr and len are ByRef outputs filled from the reply, so whatever
        ''' values the caller passes in are ignored and overwritten. The reply's name element
        ''' becomes the return value, with addr and len as separate unqualified elements after it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSectionInfo(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal pos As Integer, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByRef addr As UInteger, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByRef len As UInteger) As <System.Xml.Serialization.XmlElementAttribute("name", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' The results array follows the order of the reply elements: index 0 is name, 1 is
            ' addr, 2 is len. Example: a reply with some name, addr 4096 and len 256 sets addr =
            ' 4096 and len = 256 and returns the name.
            Dim results() As Object = Me.Invoke("GetSectionInfo", New Object() {pos})
            addr = CType(results(1),UInteger)
            len = CType(results(2),UInteger)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetSectionInfoAsync(ByVal pos As Integer)
            Me.GetSectionInfoAsync(pos, Nothing)
        End Sub
        
        ''' <summary>
        ''' The async form cannot fill ByRef arguments. name, addr and len all arrive only in the
        ''' Results array that is passed to GetSectionInfoCompletedEventArgs.
        ''' </summary>
        Public Overloads Sub GetSectionInfoAsync(ByVal pos As Integer, ByVal userState As Object)
            If (Me.GetSectionInfoOperationCompleted Is Nothing) Then
                Me.GetSectionInfoOperationCompleted = AddressOf Me.OnGetSectionInfoOperationCompleted
            End If
            Me.InvokeAsync("GetSectionInfo", New Object() {pos}, Me.GetSectionInfoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetSectionInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSectionInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetSectionInfoCompleted(Me, New GetSectionInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Asks for the byte count of the section at pos and returns it as an unsigned value. The
        ''' request element is named pos only because the parameter is, so renaming the parameter
        ''' renames the element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSectionBytesCount(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal pos As Integer) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> UInteger
            Dim results() As Object = Me.Invoke("GetSectionBytesCount", New Object() {pos})
            Return CType(results(0),UInteger)
        End Function
        
        Public Overloads Sub GetSectionBytesCountAsync(ByVal pos As Integer)
            Me.GetSectionBytesCountAsync(pos, Nothing)
        End Sub
        
        Public Overloads Sub GetSectionBytesCountAsync(ByVal pos As Integer, ByVal userState As Object)
            If (Me.GetSectionBytesCountOperationCompleted Is Nothing) Then
                Me.GetSectionBytesCountOperationCompleted = AddressOf Me.OnGetSectionBytesCountOperationCompleted
            End If
            Me.InvokeAsync("GetSectionBytesCount", New Object() {pos}, Me.GetSectionBytesCountOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetSectionBytesCountOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSectionBytesCountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetSectionBytesCountCompleted(Me, New GetSectionBytesCountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' GetCurrentByte and GetTotalBytes are separate round trips. Reading both gives two values
        ''' taken at slightly different moments, not one snapshot.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCurrentByte() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> UInteger
            Dim results() As Object = Me.Invoke("GetCurrentByte", New Object(-1) {})
            Return CType(results(0),UInteger)
        End Function
        
        Public Overloads Sub GetCurrentByteAsync()
            Me.GetCurrentByteAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetCurrentByteAsync(ByVal userState As Object)
            If (Me.GetCurrentByteOperationCompleted Is Nothing) Then
                Me.GetCurrentByteOperationCompleted = AddressOf Me.OnGetCurrentByteOperationCompleted
            End If
            Me.InvokeAsync("GetCurrentByte", New Object(-1) {}, Me.GetCurrentByteOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetCurrentByteOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetCurrentByteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetCurrentByteCompleted(Me, New GetCurrentByteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTotalBytes() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> UInteger
            Dim results() As Object = Me.Invoke("GetTotalBytes", New Object(-1) {})
            Return CType(results(0),UInteger)
        End Function
        
        Public Overloads Sub GetTotalBytesAsync()
            Me.GetTotalBytesAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetTotalBytesAsync(ByVal userState As Object)
            If (Me.GetTotalBytesOperationCompleted Is Nothing) Then
                Me.GetTotalBytesOperationCompleted = AddressOf Me.OnGetTotalBytesOperationCompleted
            End If
            Me.InvokeAsync("GetTotalBytes", New Object(-1) {}, Me.GetTotalBytesOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetTotalBytesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetTotalBytesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetTotalBytesCompleted(Me, New GetTotalBytesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Inside this class an unqualified Eof refers to this method, which shadows the
        ''' Microsoft.VisualBasic EOF function for file numbers.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Eof() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("Eof", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub EofAsync()
            Me.EofAsync(Nothing)
        End Sub
        
        Public Overloads Sub EofAsync(ByVal userState As Object)
            If (Me.EofOperationCompleted Is Nothing) Then
                Me.EofOperationCompleted = AddressOf Me.OnEofOperationCompleted
            End If
            Me.InvokeAsync("Eof", New Object(-1) {}, Me.EofOperationCompleted, userState)
        End Sub
        
        Private Sub OnEofOperationCompleted(ByVal arg As Object)
            If (Not (Me.EofCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EofCompleted(Me, New EofCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The result is nullable base64Binary. A nil result element yields Nothing rather than an
        ''' empty array, so callers must test for Nothing before reading Length.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSectionData(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal pos As Integer) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> Byte()
            Dim results() As Object = Me.Invoke("GetSectionData", New Object() {pos})
            ' Converting the Object to Byte() is a reference cast: Nothing passes through, and any
            ' other type throws InvalidCastException.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetSectionDataAsync(ByVal pos As Integer)
            Me.GetSectionDataAsync(pos, Nothing)
        End Sub
        
        Public Overloads Sub GetSectionDataAsync(ByVal pos As Integer, ByVal userState As Object)
            If (Me.GetSectionDataOperationCompleted Is Nothing) Then
                Me.GetSectionDataOperationCompleted = AddressOf Me.OnGetSectionDataOperationCompleted
            End If
            Me.InvokeAsync("GetSectionData", New Object() {pos}, Me.GetSectionDataOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetSectionDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSectionDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetSectionDataCompleted(Me, New GetSectionDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends instrument-address and then modeReboot. Invoke maps array positions to parameters,
        ''' not names, so the argument array below must keep the parameter order. The XML serializer
        ''' writes the RebootMode value as the enum's XML text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RebootDevice(<System.Xml.Serialization.XmlElementAttribute("instrument-address", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal instrumentaddress As Integer, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal modeReboot As RebootMode) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("RebootDevice", New Object() {instrumentaddress, modeReboot})
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Both arguments are boxed into the argument array when the call is queued, so later
        ''' changes to the caller's variables do not affect it.
        ''' </summary>
        Public Overloads Sub RebootDeviceAsync(ByVal instrumentaddress As Integer, ByVal modeReboot As RebootMode)
            Me.RebootDeviceAsync(instrumentaddress, modeReboot, Nothing)
        End Sub
        
        Public Overloads Sub RebootDeviceAsync(ByVal instrumentaddress As Integer, ByVal modeReboot As RebootMode, ByVal userState As Object)
            If (Me.RebootDeviceOperationCompleted Is Nothing) Then
                Me.RebootDeviceOperationCompleted = AddressOf Me.OnRebootDeviceOperationCompleted
            End If
            Me.InvokeAsync("RebootDevice", New Object() {instrumentaddress, modeReboot}, Me.RebootDeviceOperationCompleted, userState)
        End Sub
        
        Private Sub OnRebootDeviceOperationCompleted(ByVal arg As Object)
            If (Not (Me.RebootDeviceCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RebootDeviceCompleted(Me, New RebootDeviceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one Boolean in an element named fix-firmware, written as true or false. The
        ''' Boolean result is whatever the service reports; a False reply raises no exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateSetFix(<System.Xml.Serialization.XmlElementAttribute("fix-firmware", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fixfirmware As Boolean) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("UpdateSetFix", New Object() {fixfirmware})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub UpdateSetFixAsync(ByVal fixfirmware As Boolean)
            Me.UpdateSetFixAsync(fixfirmware, Nothing)
        End Sub
        
        Public Overloads Sub UpdateSetFixAsync(ByVal fixfirmware As Boolean, ByVal userState As Object)
            If (Me.UpdateSetFixOperationCompleted Is Nothing) Then
                Me.UpdateSetFixOperationCompleted = AddressOf Me.OnUpdateSetFixOperationCompleted
            End If
            Me.InvokeAsync("UpdateSetFix", New Object() {fixfirmware}, Me.UpdateSetFixOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateSetFixOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateSetFixCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateSetFixCompleted(Me, New UpdateSetFixCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' increment and bytes are Byte, so each can only carry 0 to 255. Converting a larger
        ''' Integer with CByte before the call throws OverflowException, and no request is sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FixFirmware(<System.Xml.Serialization.XmlElementAttribute("instrument-address", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal instrumentaddress As Integer, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal increment As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal bytes As Byte) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            ' A three-element array in parameter order: instrumentaddress, increment, bytes.
            Dim results() As Object = Me.Invoke("FixFirmware", New Object() {instrumentaddress, increment, bytes})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub FixFirmwareAsync(ByVal instrumentaddress As Integer, ByVal increment As Byte, ByVal bytes As Byte)
            Me.FixFirmwareAsync(instrumentaddress, increment, bytes, Nothing)
        End Sub
        
        Public Overloads Sub FixFirmwareAsync(ByVal instrumentaddress As Integer, ByVal increment As Byte, ByVal bytes As Byte, ByVal userState As Object)
            If (Me.FixFirmwareOperationCompleted Is Nothing) Then
                Me.FixFirmwareOperationCompleted = AddressOf Me.OnFixFirmwareOperationCompleted
            End If
            Me.InvokeAsync("FixFirmware", New Object() {instrumentaddress, increment, bytes}, Me.FixFirmwareOperationCompleted, userState)
        End Sub
        
        Private Sub OnFixFirmwareOperationCompleted(ByVal arg As Object)
            If (Not (Me.FixFirmwareCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FixFirmwareCompleted(Me, New FixFirmwareCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A parameterless command. The Boolean is the service's own success report, and a False
        ''' reply does not throw.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EraseEEProm() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("EraseEEProm", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub EraseEEPromAsync()
            Me.EraseEEPromAsync(Nothing)
        End Sub
        
        Public Overloads Sub EraseEEPromAsync(ByVal userState As Object)
            If (Me.EraseEEPromOperationCompleted Is Nothing) Then
                Me.EraseEEPromOperationCompleted = AddressOf Me.OnEraseEEPromOperationCompleted
            End If
            Me.InvokeAsync("EraseEEProm", New Object(-1) {}, Me.EraseEEPromOperationCompleted, userState)
        End Sub
        
        Private Sub OnEraseEEPromOperationCompleted(ByVal arg As Object)
            If (Not (Me.EraseEEPromCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EraseEEPromCompleted(Me, New EraseEEPromCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the instrument address and the boot-firmware Boolean, in that order, as elements
        ''' named instrument-address and boot-firmware.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateStart(<System.Xml.Serialization.XmlElementAttribute("instrument-address", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal instrumentaddress As Integer, <System.Xml.Serialization.XmlElementAttribute("boot-firmware", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal bootfirmware As Boolean) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("UpdateStart", New Object() {instrumentaddress, bootfirmware})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub UpdateStartAsync(ByVal instrumentaddress As Integer, ByVal bootfirmware As Boolean)
            Me.UpdateStartAsync(instrumentaddress, bootfirmware, Nothing)
        End Sub
        
        Public Overloads Sub UpdateStartAsync(ByVal instrumentaddress As Integer, ByVal bootfirmware As Boolean, ByVal userState As Object)
            If (Me.UpdateStartOperationCompleted Is Nothing) Then
                Me.UpdateStartOperationCompleted = AddressOf Me.OnUpdateStartOperationCompleted
            End If
            Me.InvokeAsync("UpdateStart", New Object() {instrumentaddress, bootfirmware}, Me.UpdateStartOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateStartOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateStartCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateStartCompleted(Me, New UpdateStartCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The counterpart command with no arguments; it reports a Boolean from the service rather
        ''' than throwing on refusal.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateStop() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("UpdateStop", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub UpdateStopAsync()
            Me.UpdateStopAsync(Nothing)
        End Sub
        
        Public Overloads Sub UpdateStopAsync(ByVal userState As Object)
            If (Me.UpdateStopOperationCompleted Is Nothing) Then
                Me.UpdateStopOperationCompleted = AddressOf Me.OnUpdateStopOperationCompleted
            End If
            Me.InvokeAsync("UpdateStop", New Object(-1) {}, Me.UpdateStopOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateStopOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateStopCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateStopCompleted(Me, New UpdateStopCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' One-way: the method is a Sub, the attribute has no ResponseNamespace, and the client
        ''' does not wait for a SOAP reply. Returning from UpdateAbort only means the request was
        ''' handed over, not that anything was aborted. Any effect has to be seen through separate
        ''' status calls.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", OneWay:=true, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UpdateAbort()
            ' The return of Invoke is discarded, because a one-way call has no result elements to
            ' read.
            Me.Invoke("UpdateAbort", New Object(-1) {})
        End Sub
        
        Public Overloads Sub UpdateAbortAsync()
            Me.UpdateAbortAsync(Nothing)
        End Sub
        
        Public Overloads Sub UpdateAbortAsync(ByVal userState As Object)
            If (Me.UpdateAbortOperationCompleted Is Nothing) Then
                Me.UpdateAbortOperationCompleted = AddressOf Me.OnUpdateAbortOperationCompleted
            End If
            ' Completion of this async call likewise marks only delivery of the request.
            Me.InvokeAsync("UpdateAbort", New Object(-1) {}, Me.UpdateAbortOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateAbortOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateAbortCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A one-way operation has no Results, so the generic AsyncCompletedEventArgs
                ' carries only Error, Cancelled and UserState.
                RaiseEvent UpdateAbortCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Also one-way and parameterless, so success here likewise means only that the request was
        ''' delivered.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", OneWay:=true, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UpdateAbortReset()
            Me.Invoke("UpdateAbortReset", New Object(-1) {})
        End Sub
        
        Public Overloads Sub UpdateAbortResetAsync()
            Me.UpdateAbortResetAsync(Nothing)
        End Sub
        
        Public Overloads Sub UpdateAbortResetAsync(ByVal userState As Object)
            If (Me.UpdateAbortResetOperationCompleted Is Nothing) Then
                Me.UpdateAbortResetOperationCompleted = AddressOf Me.OnUpdateAbortResetOperationCompleted
            End If
            Me.InvokeAsync("UpdateAbortReset", New Object(-1) {}, Me.UpdateAbortResetOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateAbortResetOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateAbortResetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateAbortResetCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Each update-status query below returns the service's current answer with no caching.
        ''' Polling them in sequence samples the state at different moments.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsUpdateIdle() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("IsUpdateIdle", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub IsUpdateIdleAsync()
            Me.IsUpdateIdleAsync(Nothing)
        End Sub
        
        Public Overloads Sub IsUpdateIdleAsync(ByVal userState As Object)
            If (Me.IsUpdateIdleOperationCompleted Is Nothing) Then
                Me.IsUpdateIdleOperationCompleted = AddressOf Me.OnIsUpdateIdleOperationCompleted
            End If
            Me.InvokeAsync("IsUpdateIdle", New Object(-1) {}, Me.IsUpdateIdleOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsUpdateIdleOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsUpdateIdleCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsUpdateIdleCompleted(Me, New IsUpdateIdleCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsUpdateCompleted() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("IsUpdateCompleted", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub IsUpdateCompletedAsync()
            Me.IsUpdateCompletedAsync(Nothing)
        End Sub
        
        Public Overloads Sub IsUpdateCompletedAsync(ByVal userState As Object)
            If (Me.IsUpdateCompletedOperationCompleted Is Nothing) Then
                Me.IsUpdateCompletedOperationCompleted = AddressOf Me.OnIsUpdateCompletedOperationCompleted
            End If
            Me.InvokeAsync("IsUpdateCompleted", New Object(-1) {}, Me.IsUpdateCompletedOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsUpdateCompletedOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsUpdateCompletedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsUpdateCompletedCompleted(Me, New IsUpdateCompletedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsErasingSector() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("IsErasingSector", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub IsErasingSectorAsync()
            Me.IsErasingSectorAsync(Nothing)
        End Sub
        
        Public Overloads Sub IsErasingSectorAsync(ByVal userState As Object)
            If (Me.IsErasingSectorOperationCompleted Is Nothing) Then
                Me.IsErasingSectorOperationCompleted = AddressOf Me.OnIsErasingSectorOperationCompleted
            End If
            Me.InvokeAsync("IsErasingSector", New Object(-1) {}, Me.IsErasingSectorOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsErasingSectorOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsErasingSectorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsErasingSectorCompleted(Me, New IsErasingSectorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns the Double parsed from the reply; the client neither clamps nor rescales it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateProgressFraction() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Double
            Dim results() As Object = Me.Invoke("GetUpdateProgressFraction", New Object(-1) {})
            Return CType(results(0),Double)
        End Function
        
        Public Overloads Sub GetUpdateProgressFractionAsync()
            Me.GetUpdateProgressFractionAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetUpdateProgressFractionAsync(ByVal userState As Object)
            If (Me.GetUpdateProgressFractionOperationCompleted Is Nothing) Then
                Me.GetUpdateProgressFractionOperationCompleted = AddressOf Me.OnGetUpdateProgressFractionOperationCompleted
            End If
            Me.InvokeAsync("GetUpdateProgressFraction", New Object(-1) {}, Me.GetUpdateProgressFractionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdateProgressFractionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUpdateProgressFractionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUpdateProgressFractionCompleted(Me, New GetUpdateProgressFractionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' GetUpdateLastAddress and GetUpdatePrevAddress both return UInteger addresses. Reading
        ''' both takes two round trips, so during a running update they can reflect different
        ''' moments.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateLastAddress() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> UInteger
            Dim results() As Object = Me.Invoke("GetUpdateLastAddress", New Object(-1) {})
            Return CType(results(0),UInteger)
        End Function
        
        Public Overloads Sub GetUpdateLastAddressAsync()
            Me.GetUpdateLastAddressAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetUpdateLastAddressAsync(ByVal userState As Object)
            If (Me.GetUpdateLastAddressOperationCompleted Is Nothing) Then
                Me.GetUpdateLastAddressOperationCompleted = AddressOf Me.OnGetUpdateLastAddressOperationCompleted
            End If
            Me.InvokeAsync("GetUpdateLastAddress", New Object(-1) {}, Me.GetUpdateLastAddressOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdateLastAddressOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUpdateLastAddressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUpdateLastAddressCompleted(Me, New GetUpdateLastAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdatePrevAddress() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> UInteger
            Dim results() As Object = Me.Invoke("GetUpdatePrevAddress", New Object(-1) {})
            Return CType(results(0),UInteger)
        End Function
        
        Public Overloads Sub GetUpdatePrevAddressAsync()
            Me.GetUpdatePrevAddressAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetUpdatePrevAddressAsync(ByVal userState As Object)
            If (Me.GetUpdatePrevAddressOperationCompleted Is Nothing) Then
                Me.GetUpdatePrevAddressOperationCompleted = AddressOf Me.OnGetUpdatePrevAddressOperationCompleted
            End If
            Me.InvokeAsync("GetUpdatePrevAddress", New Object(-1) {}, Me.GetUpdatePrevAddressOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdatePrevAddressOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUpdatePrevAddressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUpdatePrevAddressCompleted(Me, New GetUpdatePrevAddressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The XML serializer maps the result text onto an UploadState member. A text the enum does
        ''' not define makes deserialization fail, and Invoke throws an InvalidOperationException
        ''' instead of returning a default value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateState() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> UploadState
            Dim results() As Object = Me.Invoke("GetUpdateState", New Object(-1) {})
            Return CType(results(0),UploadState)
        End Function
        
        Public Overloads Sub GetUpdateStateAsync()
            Me.GetUpdateStateAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetUpdateStateAsync(ByVal userState As Object)
            If (Me.GetUpdateStateOperationCompleted Is Nothing) Then
                Me.GetUpdateStateOperationCompleted = AddressOf Me.OnGetUpdateStateOperationCompleted
            End If
            Me.InvokeAsync("GetUpdateState", New Object(-1) {}, Me.GetUpdateStateOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdateStateOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUpdateStateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUpdateStateCompleted(Me, New GetUpdateStateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsUpdateInProgress() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("IsUpdateInProgress", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub IsUpdateInProgressAsync()
            Me.IsUpdateInProgressAsync(Nothing)
        End Sub
        
        Public Overloads Sub IsUpdateInProgressAsync(ByVal userState As Object)
            If (Me.IsUpdateInProgressOperationCompleted Is Nothing) Then
                Me.IsUpdateInProgressOperationCompleted = AddressOf Me.OnIsUpdateInProgressOperationCompleted
            End If
            Me.InvokeAsync("IsUpdateInProgress", New Object(-1) {}, Me.IsUpdateInProgressOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsUpdateInProgressOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsUpdateInProgressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsUpdateInProgressCompleted(Me, New IsUpdateInProgressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The reply wrapper is named QueryValidFirmwareResponse, not QueryFirmwareValidResponse;
        ''' ResponseElementName overrides the default so that replies parse. The return value comes
        ''' from an element named alive, and the is-valid element fills isvalid.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseElementName:="QueryValidFirmwareResponse", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function QueryFirmwareValid(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal address As Integer, <System.Xml.Serialization.XmlElementAttribute("is-valid", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByRef isvalid As Boolean) As <System.Xml.Serialization.XmlElementAttribute("alive", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            ' Only address is sent. isvalid is output-only, so its incoming value has no effect.
            Dim results() As Object = Me.Invoke("QueryFirmwareValid", New Object() {address})
            ' Index 1 is the is-valid element, which comes second in the reply after alive.
            isvalid = CType(results(1),Boolean)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub QueryFirmwareValidAsync(ByVal address As Integer)
            Me.QueryFirmwareValidAsync(address, Nothing)
        End Sub
        
        Public Overloads Sub QueryFirmwareValidAsync(ByVal address As Integer, ByVal userState As Object)
            If (Me.QueryFirmwareValidOperationCompleted Is Nothing) Then
                Me.QueryFirmwareValidOperationCompleted = AddressOf Me.OnQueryFirmwareValidOperationCompleted
            End If
            ' As with GetSectionInfoAsync, the out value is not written back to any caller
            ' variable; both alive and is-valid reach the caller only through the completed
            ' event's args.
            Me.InvokeAsync("QueryFirmwareValid", New Object() {address}, Me.QueryFirmwareValidOperationCompleted, userState)
        End Sub
        
        Private Sub OnQueryFirmwareValidOperationCompleted(ByVal arg As Object)
            If (Not (Me.QueryFirmwareValidCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent QueryFirmwareValidCompleted(Me, New QueryFirmwareValidCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns an AbortCause member parsed from the result text under the same serializer rules
        ''' as GetUpdateState, including the exception on an undefined value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateAbortionCause() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> AbortCause
            Dim results() As Object = Me.Invoke("GetUpdateAbortionCause", New Object(-1) {})
            Return CType(results(0),AbortCause)
        End Function
        
        Public Overloads Sub GetUpdateAbortionCauseAsync()
            Me.GetUpdateAbortionCauseAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetUpdateAbortionCauseAsync(ByVal userState As Object)
            If (Me.GetUpdateAbortionCauseOperationCompleted Is Nothing) Then
                Me.GetUpdateAbortionCauseOperationCompleted = AddressOf Me.OnGetUpdateAbortionCauseOperationCompleted
            End If
            Me.InvokeAsync("GetUpdateAbortionCause", New Object(-1) {}, Me.GetUpdateAbortionCauseOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdateAbortionCauseOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUpdateAbortionCauseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUpdateAbortionCauseCompleted(Me, New GetUpdateAbortionCauseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns a fwupdateerrorcodes member parsed from the result text; an unrecognized text
        ''' fails the call the same way as the other enum results.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateAbortionLastError() As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> fwupdateerrorcodes
            Dim results() As Object = Me.Invoke("GetUpdateAbortionLastError", New Object(-1) {})
            Return CType(results(0),fwupdateerrorcodes)
        End Function
        
        Public Overloads Sub GetUpdateAbortionLastErrorAsync()
            Me.GetUpdateAbortionLastErrorAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetUpdateAbortionLastErrorAsync(ByVal userState As Object)
            If (Me.GetUpdateAbortionLastErrorOperationCompleted Is Nothing) Then
                Me.GetUpdateAbortionLastErrorOperationCompleted = AddressOf Me.OnGetUpdateAbortionLastErrorOperationCompleted
            End If
            Me.InvokeAsync("GetUpdateAbortionLastError", New Object(-1) {}, Me.GetUpdateAbortionLastErrorOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdateAbortionLastErrorOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUpdateAbortionLastErrorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetUpdateAbortionLastErrorCompleted(Me, New GetUpdateAbortionLastErrorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Reads a named Integer flag sent in a flag-name element. Which names exist is up to the
        ''' service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetClientFlag(<System.Xml.Serialization.XmlElementAttribute("flag-name", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal flagname As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Integer
            Dim results() As Object = Me.Invoke("GetClientFlag", New Object() {flagname})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetClientFlagAsync(ByVal flagname As String)
            Me.GetClientFlagAsync(flagname, Nothing)
        End Sub
        
        Public Overloads Sub GetClientFlagAsync(ByVal flagname As String, ByVal userState As Object)
            If (Me.GetClientFlagOperationCompleted Is Nothing) Then
                Me.GetClientFlagOperationCompleted = AddressOf Me.OnGetClientFlagOperationCompleted
            End If
            Me.InvokeAsync("GetClientFlag", New Object() {flagname}, Me.GetClientFlagOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetClientFlagOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetClientFlagCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetClientFlagCompleted(Me, New GetClientFlagCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends flag-name and then value. The second element takes its name from the parameter, so
        ''' renaming value in code changes the wire element. The Boolean result is the service's
        ''' acknowledgement.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetClientFlag(<System.Xml.Serialization.XmlElementAttribute("flag-name", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal flagname As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal value As Integer) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("SetClientFlag", New Object() {flagname, value})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetClientFlagAsync(ByVal flagname As String, ByVal value As Integer)
            Me.SetClientFlagAsync(flagname, value, Nothing)
        End Sub
        
        Public Overloads Sub SetClientFlagAsync(ByVal flagname As String, ByVal value As Integer, ByVal userState As Object)
            If (Me.SetClientFlagOperationCompleted Is Nothing) Then
                Me.SetClientFlagOperationCompleted = AddressOf Me.OnSetClientFlagOperationCompleted
            End If
            Me.InvokeAsync("SetClientFlag", New Object() {flagname, value}, Me.SetClientFlagOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetClientFlagOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetClientFlagCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetClientFlagCompleted(Me, New SetClientFlagCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The result is an array wrapper element named result whose item children are each
        ''' deserialized into a ClientMessage. IsNullable on the wrapper turns a nil result into
        ''' Nothing, while a wrapper that is present but empty gives a zero-length array. The items
        ''' themselves are declared not nil-able.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://www.scalevendor.example/VM25/scada2011", ResponseNamespace:="http://www.scalevendor.example/VM25/scada2011", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetClientMessages() As <System.Xml.Serialization.XmlArrayAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true), System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)> ClientMessage()
            Dim results() As Object = Me.Invoke("GetClientMessages", New Object(-1) {})
            ' A reference cast, so a Nothing result reaches the caller unchanged and must be
            ' checked before iterating.
            Return CType(results(0),ClientMessage())
        End Function
        
        Public Overloads Sub GetClientMessagesAsync()
            Me.GetClientMessagesAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetClientMessagesAsync(ByVal userState As Object)
            If (Me.GetClientMessagesOperationCompleted Is Nothing) Then
                Me.GetClientMessagesOperationCompleted = AddressOf Me.OnGetClientMessagesOperationCompleted
            End If
            Me.InvokeAsync("GetClientMessages", New Object(-1) {}, Me.GetClientMessagesOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetClientMessagesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetClientMessagesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetClientMessagesCompleted(Me, New GetClientMessagesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending Async call that was started with this exact userState object,
        ''' matched by reference. The base class then reports it through the operation's Completed
        ''' event with Cancelled set.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as local for the credential rules in the constructor and
        ''' the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL counts as not local and skips the Uri constructor, which would throw
            ' on it.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A non-empty string that is not an absolute URI makes New Uri throw
            ' UriFormatException. A malformed setting therefore fails both construction and Url
            ' assignment.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
