' Wraps a remote SOAP service so the program can call its 42 operations as ordinary methods. Each
' operation is offered as a blocking call that returns the service's value, and as an asynchronous
' call that reports back through an event. On the blocking path, a public function calls the base
' class Invoke, which serializes the argument array, posts it to Url and hands back the
' deserialized reply at index 0. On the asynchronous path, an Async overload calls InvokeAsync
' with a cached completion delegate, whose private handler wraps the outcome in per-operation
' event args and raises the matching Completed event. All operations share the endpoint Url, the
' credentials choice with its explicit flag, and one lazily created delegate per operation, and
' the constructor sets Url and credentials before any call can be made.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GenSMS

    ''' <summary>
    ''' Each service operation has a blocking method, two Async overloads, a private completion
    ''' handler and a public completed event. The binding name and namespace must match the service
    ''' description, or requests are rejected. DebuggerStepThrough makes the debugger step over
    ''' these members. DesignerCategory("code") opens the class as code rather than on a component
    ''' design surface.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="GenSMSSoap", [Namespace]:="http://www.textgateway.example/"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GenSMS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' One completion delegate per operation. Each is created on the first asynchronous call of
        ''' that operation and reused afterwards, so repeated calls allocate no new delegate.
        ''' </summary>
        Private HelloWorldOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Starts as Nothing, like the HelloWorld field above. The blocking GenSMS1 never reads it;
        ''' only GenSMS1Async fills it and passes it on.
        ''' </summary>
        Private GenSMS1OperationCompleted As System.Threading.SendOrPostCallback

        Private GenSMS2OperationCompleted As System.Threading.SendOrPostCallback

        Private TestDecodingOperationCompleted As System.Threading.SendOrPostCallback

        Private ClosTaskOperationCompleted As System.Threading.SendOrPostCallback

        Private CallStatusOperationCompleted As System.Threading.SendOrPostCallback

        Private ChkAuthOperationCompleted As System.Threading.SendOrPostCallback

        Private AddAuthOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' The eMan and eMAN prefixes on these fields follow the operation names letter for letter.
        ''' Each field pairs with a handler named On plus the operation name, such as
        ''' OneMan_Inv1OperationCompleted.
        ''' </summary>
        Private eMan_Inv1OperationCompleted As System.Threading.SendOrPostCallback

        Private eMan_Password1OperationCompleted As System.Threading.SendOrPostCallback

        Private eMan_Password2OperationCompleted As System.Threading.SendOrPostCallback

        Private eMan_Password3OperationCompleted As System.Threading.SendOrPostCallback

        Private eMan_AddINVOperationCompleted As System.Threading.SendOrPostCallback

        Private eMan_ChkAuthOperationCompleted As System.Threading.SendOrPostCallback

        Private eMAN_AddAuthOperationCompleted As System.Threading.SendOrPostCallback

        Private eMan_VerAccOperationCompleted As System.Threading.SendOrPostCallback

        Private eMan_AddPasswordOperationCompleted As System.Threading.SendOrPostCallback

        Private eMAN_PDCase1OperationCompleted As System.Threading.SendOrPostCallback

        Private eMan_Task1OperationCompleted As System.Threading.SendOrPostCallback

        Private eMan_TaskCurOperationCompleted As System.Threading.SendOrPostCallback

        Private eMan_TaskOptionOperationCompleted As System.Threading.SendOrPostCallback

        Private eMAN_PDCase2OperationCompleted As System.Threading.SendOrPostCallback

        Private eMAN_NotesOperationCompleted As System.Threading.SendOrPostCallback

        Private eMAN_AddPDCaseOperationCompleted As System.Threading.SendOrPostCallback

        Private eMAN_AddNotesOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Like every field here, each iTAX field is written only by its own Async method, so one
        ''' operation never routes its completion to another operation's handler.
        ''' </summary>
        Private iTAX_Index1OperationCompleted As System.Threading.SendOrPostCallback

        Private iTAX_Index2OperationCompleted As System.Threading.SendOrPostCallback

        Private iTAX_Index3OperationCompleted As System.Threading.SendOrPostCallback

        Private iTAX_ROC1OperationCompleted As System.Threading.SendOrPostCallback

        Private iTAX_ROC2OperationCompleted As System.Threading.SendOrPostCallback

        Private iTAX_MISCOperationCompleted As System.Threading.SendOrPostCallback

        Private ClientCallHistoryOperationCompleted As System.Threading.SendOrPostCallback

        Private ClientDetailOperationCompleted As System.Threading.SendOrPostCallback

        Private MDAiTAX_RetStatOperationCompleted As System.Threading.SendOrPostCallback

        Private MDAiTAX_RetStat2OperationCompleted As System.Threading.SendOrPostCallback

        Private MDAiTAX_RetStat3OperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' The SMS fields keep the numeric suffixes of their operation names, so SMS_Login_1 and
        ''' SMS_Balance_2 each have a field of their own despite the similar names.
        ''' </summary>
        Private SMS_Login_1OperationCompleted As System.Threading.SendOrPostCallback

        Private SMS_SendSingle_3OperationCompleted As System.Threading.SendOrPostCallback

        Private SMS_Group_4OperationCompleted As System.Threading.SendOrPostCallback

        Private SMS_GroupSMS_5OperationCompleted As System.Threading.SendOrPostCallback

        Private SMS_Balance_2OperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Last of the completion fields. Together with HelloWorldOperationCompleted they make
        ''' forty-two, one for each web operation in the class.
        ''' </summary>
        Private ComplainRegOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' True once credentials are fixed, either set by a caller or by the constructor for a
        ''' non-local address. False only while the constructor's automatic localhost credentials
        ''' are in force.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' The endpoint comes from the application settings. If that value is not an absolute URI,
        ''' the Uri constructor in IsLocalFileSystemWebService throws UriFormatException, and
        ''' construction fails.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first and leaves the base Url empty and
            ' UseDefaultCredentials False, and the Url assignment on the next line depends on
            ' both.
            MyBase.New()
            ' Assigning through Me.Url runs the shadowed setter below. MyBase.Url holds no address
            ' yet, so that setter's test on the old address is False and this first assignment
            ' never switches credentials off.
            Me.Url = My.MySettings.Default.NORDELOR_in_easy_sms_www_GenSMS
            ' Tests the address just read back through the getter. For example, an address on
            ' localhost port 8080 takes the first branch, and a named remote host on port 80 takes
            ' the second.
            If (Me.IsLocalFileSystemWebService(Me.Url) = True) Then
                ' An address whose host is localhost and whose port is 1024 or above sends the
                ' current Windows credentials by default.
                Me.UseDefaultCredentials = True
                ' This must follow the line above. Writing UseDefaultCredentials through the
                ' shadowed property sets the explicit flag to True, and this line clears it again.
                ' That keeps a later change to a remote Url able to turn the credentials back off.
                Me.useDefaultCredentialsSetExplicitly = False
            Else
                ' For any other address, the flag is set as if the caller had chosen the
                ' credentials. From then on, Url changes never alter UseDefaultCredentials on
                ' their own.
                Me.useDefaultCredentialsSetExplicitly = True
            End If
        End Sub

        ''' <summary>
        ''' Shadows, not Overrides. A reference typed as this class reaches this setter. A reference
        ''' typed as SoapHttpClientProtocol sets the base Url directly and skips the credentials
        ''' check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reads from the base class, so this getter and a base-typed reference always see
                ' the same address; only the setters behave differently.
                Return MyBase.Url
            End Get
            Set(ByVal value As String)
                ' Credentials are dropped only when all three hold: the old address was local,
                ' nobody set credentials explicitly, and the new address is not local. For
                ' example, moving from localhost port 8080 to a remote host turns default
                ' credentials off. Moving from localhost port 8080 to localhost port 9090 leaves
                ' them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = True) _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = False)) _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = False)) Then
                    ' This writes MyBase directly so the explicit flag stays False. Going through
                    ' Me.UseDefaultCredentials would mark the choice as explicit.
                    MyBase.UseDefaultCredentials = False
                End If
                ' The old address is read before this assignment. Reversing the order would
                ' compare the new address with itself, and the check above could never fire.
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows as well. Any write through a reference typed as this class marks the credentials
        ''' choice as explicit, after which Url changes leave it alone. Writes through a base-typed
        ''' reference do not set the flag.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Returns the base value whether it was written through this class, through a
                ' base-typed reference, or by the Url setter's automatic switch-off.
                Return MyBase.UseDefaultCredentials
            End Get
            Set(ByVal value As Boolean)
                ' Writing the value the property already holds still counts as an explicit choice.
                ' For example, setting True on a localhost proxy that is already True locks the
                ' credentials, because the flag below is set without comparing old and new values.
                MyBase.UseDefaultCredentials = value
                ' Once this is True, the Url setter never touches UseDefaultCredentials again for
                ' the life of this instance.
                Me.useDefaultCredentialsSetExplicitly = True
            End Set
        End Property

        ''' <summary>
        ''' The completed events are raised only for the Async methods; blocking calls never raise
        ''' them. Handlers must check Error and Cancelled before using the result.
        ''' </summary>
        Public Event HelloWorldCompleted As HelloWorldCompletedEventHandler

        ''' <summary>
        ''' Raised with GenSMS1CompletedEventArgs, whose Results array holds the Boolean reply at
        ''' index 0 when the call succeeded.
        ''' </summary>
        Public Event GenSMS1Completed As GenSMS1CompletedEventHandler

        Public Event GenSMS2Completed As GenSMS2CompletedEventHandler

        Public Event TestDecodingCompleted As TestDecodingCompletedEventHandler

        Public Event ClosTaskCompleted As ClosTaskCompletedEventHandler

        Public Event CallStatusCompleted As CallStatusCompletedEventHandler

        Public Event ChkAuthCompleted As ChkAuthCompletedEventHandler

        Public Event AddAuthCompleted As AddAuthCompletedEventHandler

        ''' <summary>
        ''' Adding the same handler method twice makes it run twice per completion, since each
        ''' AddHandler appends another entry to the event's delegate list.
        ''' </summary>
        Public Event eMan_Inv1Completed As eMan_Inv1CompletedEventHandler

        Public Event eMan_Password1Completed As eMan_Password1CompletedEventHandler

        Public Event eMan_Password2Completed As eMan_Password2CompletedEventHandler

        Public Event eMan_Password3Completed As eMan_Password3CompletedEventHandler

        Public Event eMan_AddINVCompleted As eMan_AddINVCompletedEventHandler

        Public Event eMan_ChkAuthCompleted As eMan_ChkAuthCompletedEventHandler

        Public Event eMAN_AddAuthCompleted As eMAN_AddAuthCompletedEventHandler

        Public Event eMan_VerAccCompleted As eMan_VerAccCompletedEventHandler

        Public Event eMan_AddPasswordCompleted As eMan_AddPasswordCompletedEventHandler

        Public Event eMAN_PDCase1Completed As eMAN_PDCase1CompletedEventHandler

        Public Event eMan_Task1Completed As eMan_Task1CompletedEventHandler

        Public Event eMan_TaskCurCompleted As eMan_TaskCurCompletedEventHandler

        Public Event eMan_TaskOptionCompleted As eMan_TaskOptionCompletedEventHandler

        Public Event eMAN_PDCase2Completed As eMAN_PDCase2CompletedEventHandler

        Public Event eMAN_NotesCompleted As eMAN_NotesCompletedEventHandler

        Public Event eMAN_AddPDCaseCompleted As eMAN_AddPDCaseCompletedEventHandler

        Public Event eMAN_AddNotesCompleted As eMAN_AddNotesCompletedEventHandler

        ''' <summary>
        ''' Raised on the synchronization context captured when iTAX_Index1Async was called. When
        ''' the call starts on a worker thread with no such context, handlers run on a thread-pool
        ''' thread and must marshal any UI work themselves.
        ''' </summary>
        Public Event iTAX_Index1Completed As iTAX_Index1CompletedEventHandler

        Public Event iTAX_Index2Completed As iTAX_Index2CompletedEventHandler

        Public Event iTAX_Index3Completed As iTAX_Index3CompletedEventHandler

        Public Event iTAX_ROC1Completed As iTAX_ROC1CompletedEventHandler

        Public Event iTAX_ROC2Completed As iTAX_ROC2CompletedEventHandler

        Public Event iTAX_MISCCompleted As iTAX_MISCCompletedEventHandler

        Public Event ClientCallHistoryCompleted As ClientCallHistoryCompletedEventHandler

        Public Event ClientDetailCompleted As ClientDetailCompletedEventHandler

        Public Event MDAiTAX_RetStatCompleted As MDAiTAX_RetStatCompletedEventHandler

        Public Event MDAiTAX_RetStat2Completed As MDAiTAX_RetStat2CompletedEventHandler

        Public Event MDAiTAX_RetStat3Completed As MDAiTAX_RetStat3CompletedEventHandler

        ''' <summary>
        ''' One event serves every SMS_Login_1Async call on the instance, so a handler can tell
        ''' overlapping calls apart only by the UserState it gets back.
        ''' </summary>
        Public Event SMS_Login_1Completed As SMS_Login_1CompletedEventHandler

        Public Event SMS_SendSingle_3Completed As SMS_SendSingle_3CompletedEventHandler

        Public Event SMS_Group_4Completed As SMS_Group_4CompletedEventHandler

        Public Event SMS_GroupSMS_5Completed As SMS_GroupSMS_5CompletedEventHandler

        Public Event SMS_Balance_2Completed As SMS_Balance_2CompletedEventHandler

        ''' <summary>
        ''' Removing the last handler sets the backing field ComplainRegCompletedEvent back to
        ''' Nothing, and a ComplainReg reply that arrives after that is dropped by its completion
        ''' handler.
        ''' </summary>
        Public Event ComplainRegCompleted As ComplainRegCompletedEventHandler

        ''' <summary>
        ''' The SOAP action, request namespace and response namespace must match the service
        ''' exactly. Literal use with Wrapped style puts the parameters inside one element named
        ''' after the operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/HelloWorld", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function HelloWorld() As String
            ' Invoke looks up this method's SOAP metadata by the name string, so the string must
            ' equal the .NET method name. New Object(-1) {} has upper bound -1, which makes a
            ' zero-length array for an operation with no parameters.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            ' results(0) holds the return value. A SOAP fault from the service throws
            ' SoapException out of Invoke, and a transport failure throws WebException, so this
            ' line is reached only on success.
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Passing Nothing as userState means two overlapping calls through this overload on one
        ''' instance throw ArgumentException.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync()
            ' Because this overload always passes Nothing as the state, the only way to cancel its
            ' call is CancelAsync(Nothing), which reaches whichever stateless call on this
            ' instance is pending.
            Me.HelloWorldAsync(Nothing)
        End Sub

        ''' <summary>
        ''' userState must differ from that of every asynchronous call still pending on this
        ''' instance, across all operations. A duplicate makes the base class throw
        ''' ArgumentException. The overload without userState passes Nothing, so only one such call
        ''' can be pending at a time.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync(ByVal userState As Object)
            ' The delegate is bound to this instance and created once. Later calls reuse it.
            If (Me.HelloWorldOperationCompleted Is Nothing) Then
                ' Nothing in the class resets this field, so once created the delegate lives as
                ' long as the proxy and is shared by all later HelloWorld calls.
                Me.HelloWorldOperationCompleted = AddressOf Me.OnHelloWorldOperationCompleted
            End If
            ' This returns at once. The completion callback is posted through the synchronization
            ' context current at this call. Started from a Windows Forms UI thread, the completed
            ' event therefore runs on that thread.
            Me.InvokeAsync("HelloWorld", New Object(-1) {}, Me.HelloWorldOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs once per completed asynchronous call, whether it succeeded, failed or was
        ''' cancelled.
        ''' </summary>
        Private Sub OnHelloWorldOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the outcome is dropped here, including any Error from a
            ' failed call. Nothing is thrown to the caller.
            If (Not (Me.HelloWorldCompletedEvent) Is Nothing) Then
                ' InvokeAsync posts an InvokeCompletedEventArgs as the callback argument, so this
                ' cast matches. Any other object passed in would throw InvalidCastException.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event args carry the Results array, Error, the Cancelled flag and the
                ' caller's userState unchanged.
                RaiseEvent HelloWorldCompleted(Me, New HelloWorldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Parameter names become the XML element names of the request, so renaming one changes the
        ''' message the service receives. TempMobile is a Double, which holds whole numbers exactly
        ''' up to 2^53, about 9.0e15. A 10-digit number such as 9876543210 passes unchanged, but
        ''' digits beyond 15 can be lost. Returns the service's Boolean outcome.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/GenSMS1", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function GenSMS1(ByVal TempClient As String, ByVal TempUserID As String, ByVal TempUserPass As String, ByVal TempMobile As Double, ByVal TempMess As String, ByVal TempTime As String) As Boolean
            ' The array order must match the parameter order. The base class binds values to
            ' parameters by position, not by name.
            Dim results() As Object = Me.Invoke("GenSMS1", New Object() {TempClient, TempUserID, TempUserPass, TempMobile, TempMess, TempTime})
            ' A Boolean result means the blocking call reports only success or failure, with no
            ' detail text.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' TempMobile is written in invariant format, so the decimal separator of the current
        ''' culture never enters the request. A leading zero, as in 09876543210, is already gone
        ''' once the text has become a Double.
        ''' </summary>
        Public Overloads Sub GenSMS1Async(ByVal TempClient As String, ByVal TempUserID As String, ByVal TempUserPass As String, ByVal TempMobile As Double, ByVal TempMess As String, ByVal TempTime As String)
            ' Nothing as the state means this call collides with any stateless call still pending
            ' on the instance, whatever its operation. For example, a GenSMS2Async started without
            ' state and not yet answered makes this call throw ArgumentException.
            Me.GenSMS1Async(TempClient, TempUserID, TempUserPass, TempMobile, TempMess, TempTime, Nothing)
        End Sub

        Public Overloads Sub GenSMS1Async(ByVal TempClient As String, ByVal TempUserID As String, ByVal TempUserPass As String, ByVal TempMobile As Double, ByVal TempMess As String, ByVal TempTime As String, ByVal userState As Object)
            If (Me.GenSMS1OperationCompleted Is Nothing) Then
                ' Stored once. Later GenSMS1Async calls, with or without state, hand the same
                ' delegate to InvokeAsync and rely on userState alone to tell their replies apart.
                Me.GenSMS1OperationCompleted = AddressOf Me.OnGenSMS1OperationCompleted
            End If
            ' The argument array here must stay in step with the blocking GenSMS1 call. The two
            ' are maintained separately.
            Me.InvokeAsync("GenSMS1", New Object() {TempClient, TempUserID, TempUserPass, TempMobile, TempMess, TempTime}, Me.GenSMS1OperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Receives the outcome of one GenSMS1Async call. On failure, Error holds the exception the
        ''' blocking GenSMS1 would have thrown, such as SoapException or WebException, and nothing
        ''' is thrown here.
        ''' </summary>
        Private Sub OnGenSMS1OperationCompleted(ByVal arg As Object)
            If (Not (Me.GenSMS1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The four values keep the order results, error, cancelled, state, which every
                ' handler in this class repeats. For a successful call, Results holds one element,
                ' the Boolean reply.
                RaiseEvent GenSMS1Completed(Me, New GenSMS1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Two string parameters, and the result comes back as a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/GenSMS2", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function GenSMS2(ByVal TempClient As String, ByVal TempSCode As String) As String
            ' Both values are strings. Nothing as an argument leaves that element out of the
            ' request, while an empty string sends an empty element, so the service receives two
            ' different messages.
            Dim results() As Object = Me.Invoke("GenSMS2", New Object() {TempClient, TempSCode})
            ' When the reply has no return element, results(0) is Nothing and so is the returned
            ' string, so callers can receive Nothing as well as text.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub GenSMS2Async(ByVal TempClient As String, ByVal TempSCode As String)
            ' Stateless forwarding overload. A call made through it can only be cancelled with
            ' CancelAsync(Nothing).
            Me.GenSMS2Async(TempClient, TempSCode, Nothing)
        End Sub

        Public Overloads Sub GenSMS2Async(ByVal TempClient As String, ByVal TempSCode As String, ByVal userState As Object)
            If (Me.GenSMS2OperationCompleted Is Nothing) Then
                ' Created on the first GenSMS2Async call only, so an instance that uses only the
                ' blocking GenSMS2 never allocates it.
                Me.GenSMS2OperationCompleted = AddressOf Me.OnGenSMS2OperationCompleted
            End If
            ' Returns before the exchange finishes. Network and SOAP failures surface later as
            ' Error in GenSMS2Completed, not as an exception from this call.
            Me.InvokeAsync("GenSMS2", New Object() {TempClient, TempSCode}, Me.GenSMS2OperationCompleted, userState)
        End Sub

        Private Sub OnGenSMS2OperationCompleted(ByVal arg As Object)
            ' The handler field is read when the reply arrives, not when the call started, so a
            ' handler added after GenSMS2Async returned still receives this outcome.
            If (Not (Me.GenSMS2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GenSMS2Completed(Me, New GenSMS2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Eight parameters in fixed order. Mobileno is a Double and has the same 15-digit exact
        ''' limit as GenSMS1's TempMobile.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/TestDecoding", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function TestDecoding(ByVal EncryptText As String, ByVal Password As String, ByVal GLSMS As String, ByVal MUSERId As String, ByVal MPass As String, ByVal Mobileno As Double, ByVal MID As String, ByVal TempDesc As String) As String
            ' Both password arguments go into the request body as ordinary elements. The element
            ' names are the parameter names here.
            Dim results() As Object = Me.Invoke("TestDecoding", New Object() {EncryptText, Password, GLSMS, MUSERId, MPass, Mobileno, MID, TempDesc})
            ' The reply string is handed back exactly as deserialized; any further parsing of it
            ' is left to the caller.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub TestDecodingAsync(ByVal EncryptText As String, ByVal Password As String, ByVal GLSMS As String, ByVal MUSERId As String, ByVal MPass As String, ByVal Mobileno As Double, ByVal MID As String, ByVal TempDesc As String)
            ' Same eight values as TestDecoding, followed by Nothing as the state.
            Me.TestDecodingAsync(EncryptText, Password, GLSMS, MUSERId, MPass, Mobileno, MID, TempDesc, Nothing)
        End Sub

        Public Overloads Sub TestDecodingAsync(ByVal EncryptText As String, ByVal Password As String, ByVal GLSMS As String, ByVal MUSERId As String, ByVal MPass As String, ByVal Mobileno As Double, ByVal MID As String, ByVal TempDesc As String, ByVal userState As Object)
            If (Me.TestDecodingOperationCompleted Is Nothing) Then
                ' The handler name starts with On and then the operation name, and AddressOf must
                ' name exactly that method, or this line does not compile.
                Me.TestDecodingOperationCompleted = AddressOf Me.OnTestDecodingOperationCompleted
            End If
            ' Mobileno is boxed as a Double here just as in the blocking call, so both paths send
            ' the same text for it. A whole number of sixteen or more digits, such as
            ' 1000000000000000, is written in exponent form, 1E+15.
            Me.InvokeAsync("TestDecoding", New Object() {EncryptText, Password, GLSMS, MUSERId, MPass, Mobileno, MID, TempDesc}, Me.TestDecodingOperationCompleted, userState)
        End Sub

        Private Sub OnTestDecodingOperationCompleted(ByVal arg As Object)
            ' Checking the backing field first skips the cast and the args allocation when nobody
            ' listens. RaiseEvent alone would also do nothing when there are no handlers.
            If (Not (Me.TestDecodingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers run one after another in the order they were added. If one throws, the
                ' ones after it are skipped and the exception escapes on the thread that runs this
                ' callback.
                RaiseEvent TestDecodingCompleted(Me, New TestDecodingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' TempID is a Double. Whole-number ids above 2^53 lose precision on the way to the
        ''' service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/ClosTask", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ClosTask(ByVal GlRemindOthers As String, ByVal TempID As Double, ByVal TempCode As String, ByVal TempGLIP As String, ByVal TempType As String) As String
            ' TempID travels as the second element, between two strings. An Integer or Long id
            ' compiles here because Visual Basic widens it to Double, and ids up to 2^53 arrive
            ' unchanged.
            Dim results() As Object = Me.Invoke("ClosTask", New Object() {GlRemindOthers, TempID, TempCode, TempGLIP, TempType})
            ' The string reply is returned as is; this method neither inspects nor transforms it.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub ClosTaskAsync(ByVal GlRemindOthers As String, ByVal TempID As Double, ByVal TempCode As String, ByVal TempGLIP As String, ByVal TempType As String)
            ' Forwards with Nothing as the state. A second stateless call of any operation started
            ' before this one completes throws ArgumentException.
            Me.ClosTaskAsync(GlRemindOthers, TempID, TempCode, TempGLIP, TempType, Nothing)
        End Sub

        Public Overloads Sub ClosTaskAsync(ByVal GlRemindOthers As String, ByVal TempID As Double, ByVal TempCode As String, ByVal TempGLIP As String, ByVal TempType As String, ByVal userState As Object)
            If (Me.ClosTaskOperationCompleted Is Nothing) Then
                ' Bound to this proxy instance, so the completion always raises ClosTaskCompleted
                ' on the same object that started the call.
                Me.ClosTaskOperationCompleted = AddressOf Me.OnClosTaskOperationCompleted
            End If
            ' The array must list GlRemindOthers, TempID, TempCode, TempGLIP and TempType in the
            ' same order as the blocking ClosTask, since values are bound by position.
            Me.InvokeAsync("ClosTask", New Object() {GlRemindOthers, TempID, TempCode, TempGLIP, TempType}, Me.ClosTaskOperationCompleted, userState)
        End Sub

        Private Sub OnClosTaskOperationCompleted(ByVal arg As Object)
            If (Not (Me.ClosTaskCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Me as the sender lets one handler serve several proxy instances and tell them
                ' apart.
                RaiseEvent ClosTaskCompleted(Me, New ClosTaskCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The parameter order here is TempCallNo, AppCode, IEMI. ChkAuth takes AppCode and IEMI
        ''' without a call number.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/CallStatus", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function CallStatus(ByVal TempCallNo As String, ByVal AppCode As String, ByVal IEMI As String) As String
            ' Three strings, with the call number first. Invoke blocks until the reply arrives or
            ' the base class Timeout, 100 seconds unless changed, expires and throws WebException.
            Dim results() As Object = Me.Invoke("CallStatus", New Object() {TempCallNo, AppCode, IEMI})
            ' results has one element, because this method has no ByRef parameters; index 0 is the
            ' reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub CallStatusAsync(ByVal TempCallNo As String, ByVal AppCode As String, ByVal IEMI As String)
            ' Forwards with Nothing as the state. A CallStatusAsync and a ChkAuthAsync both
            ' started without state cannot overlap on one instance.
            Me.CallStatusAsync(TempCallNo, AppCode, IEMI, Nothing)
        End Sub

        Public Overloads Sub CallStatusAsync(ByVal TempCallNo As String, ByVal AppCode As String, ByVal IEMI As String, ByVal userState As Object)
            If (Me.CallStatusOperationCompleted Is Nothing) Then
                ' Created on first use only. Two threads starting CallStatusAsync together may
                ' each assign it, but both delegates point at the same handler.
                Me.CallStatusOperationCompleted = AddressOf Me.OnCallStatusOperationCompleted
            End If
            ' Called from a form's UI thread, this returns at once and leaves the form responsive,
            ' whereas the blocking CallStatus holds the thread until the reply or the timeout.
            Me.InvokeAsync("CallStatus", New Object() {TempCallNo, AppCode, IEMI}, Me.CallStatusOperationCompleted, userState)
        End Sub

        Private Sub OnCallStatusOperationCompleted(ByVal arg As Object)
            ' The outcome of a cancelled call also passes through here, with Cancelled set, so
            ' handlers see every started call end exactly once.
            If (Not (Me.CallStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' CallStatusCompletedEventArgs receives the raw Results array; index 0 holds the
                ' reply string only when Error is Nothing.
                RaiseEvent CallStatusCompleted(Me, New CallStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' AppCode comes before IEMI. Some other operations, such as eMAN_AddAuth, put IEMI first,
        ''' so arguments cannot be copied between calls by position.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/ChkAuth", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ChkAuth(ByVal AppCode As String, ByVal IEMI As String) As String
            ' The AppCode, IEMI pair appears again in eMan_ChkAuth in the same leading places, and
            ' in CallStatus, ClientCallHistory and ClientDetail after one leading value.
            Dim results() As Object = Me.Invoke("ChkAuth", New Object() {AppCode, IEMI})
            ' A blank or Nothing reply is passed through as is; nothing here turns it into an
            ' error.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub ChkAuthAsync(ByVal AppCode As String, ByVal IEMI As String)
            ' Stateless overload. Its call is matched by CancelAsync(Nothing) and blocks any other
            ' stateless Async call on the instance until it completes.
            Me.ChkAuthAsync(AppCode, IEMI, Nothing)
        End Sub

        Public Overloads Sub ChkAuthAsync(ByVal AppCode As String, ByVal IEMI As String, ByVal userState As Object)
            If (Me.ChkAuthOperationCompleted Is Nothing) Then
                Me.ChkAuthOperationCompleted = AddressOf Me.OnChkAuthOperationCompleted
            End If
            ' Two values in the order AppCode, IEMI, the same as in the blocking ChkAuth. Swapping
            ' them still compiles, because both are strings.
            Me.InvokeAsync("ChkAuth", New Object() {AppCode, IEMI}, Me.ChkAuthOperationCompleted, userState)
        End Sub

        Private Sub OnChkAuthOperationCompleted(ByVal arg As Object)
            ' With no ChkAuthCompleted handler, the reply is read by nobody, and any Error inside
            ' it goes unreported.
            If (Not (Me.ChkAuthCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event args wrap the same Results array that the base class produced; no copy
                ' is made here.
                RaiseEvent ChkAuthCompleted(Me, New ChkAuthCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' TempMobile is a String here, unlike the Double in GenSMS1, so leading zeros and a plus
        ''' sign survive.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/AddAuth", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function AddAuth(ByVal AppCode As String, ByVal IEMI As String, ByVal TempName As String, ByVal TempCity As String, ByVal TempMobile As String, ByVal TempeMail As String) As String
            ' Six strings in the order AppCode, IEMI, TempName, TempCity, TempMobile, TempeMail.
            ' None is checked or trimmed, so surrounding spaces reach the service as typed.
            Dim results() As Object = Me.Invoke("AddAuth", New Object() {AppCode, IEMI, TempName, TempCity, TempMobile, TempeMail})
            ' The reply is the string the service returns; this proxy gives no meaning to its
            ' content.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub AddAuthAsync(ByVal AppCode As String, ByVal IEMI As String, ByVal TempName As String, ByVal TempCity As String, ByVal TempMobile As String, ByVal TempeMail As String)
            ' Forwards all six values and adds Nothing as the state.
            Me.AddAuthAsync(AppCode, IEMI, TempName, TempCity, TempMobile, TempeMail, Nothing)
        End Sub

        Public Overloads Sub AddAuthAsync(ByVal AppCode As String, ByVal IEMI As String, ByVal TempName As String, ByVal TempCity As String, ByVal TempMobile As String, ByVal TempeMail As String, ByVal userState As Object)
            If (Me.AddAuthOperationCompleted Is Nothing) Then
                ' The handler is private, so outside code learns of the outcome only through
                ' AddAuthCompleted.
                Me.AddAuthOperationCompleted = AddressOf Me.OnAddAuthOperationCompleted
            End If
            ' Passing Nothing for TempeMail or any other value omits that element from the request
            ' rather than sending it empty.
            Me.InvokeAsync("AddAuth", New Object() {AppCode, IEMI, TempName, TempCity, TempMobile, TempeMail}, Me.AddAuthOperationCompleted, userState)
        End Sub

        Private Sub OnAddAuthOperationCompleted(ByVal arg As Object)
            ' Read at completion time, so attaching AddAuthCompleted after the call has started is
            ' enough to receive its outcome.
            If (Not (Me.AddAuthCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised on the context captured when AddAuthAsync was called, so a call started
                ' from the UI thread can update controls directly in its handler.
                RaiseEvent AddAuthCompleted(Me, New AddAuthCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' TempTable and TempSID open many of the eMan operations. Each of those takes the same two
        ''' leading values in this order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_Inv1", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_Inv1(ByVal TempTable As String, ByVal TempSID As String) As String
            ' The two values go as elements named TempTable and TempSID inside an eMan_Inv1
            ' wrapper element in the service namespace.
            Dim results() As Object = Me.Invoke("eMan_Inv1", New Object() {TempTable, TempSID})
            ' The conversion to String uses the first and only element of results.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMan_Inv1Async(ByVal TempTable As String, ByVal TempSID As String)
            ' Stateless forwarding overload. For example, starting this twice in a row without
            ' waiting throws ArgumentException on the second call.
            Me.eMan_Inv1Async(TempTable, TempSID, Nothing)
        End Sub

        Public Overloads Sub eMan_Inv1Async(ByVal TempTable As String, ByVal TempSID As String, ByVal userState As Object)
            If (Me.eMan_Inv1OperationCompleted Is Nothing) Then
                ' The handler name is On followed directly by eMan_Inv1, which reads as
                ' OneMan_Inv1OperationCompleted; AddressOf must name exactly this method.
                Me.eMan_Inv1OperationCompleted = AddressOf Me.OneMan_Inv1OperationCompleted
            End If
            ' The name string eMan_Inv1 selects the blocking method's SOAP metadata, so the
            ' request built here is the same as the one eMan_Inv1 sends.
            Me.InvokeAsync("eMan_Inv1", New Object() {TempTable, TempSID}, Me.eMan_Inv1OperationCompleted, userState)
        End Sub

        Private Sub OneMan_Inv1OperationCompleted(ByVal arg As Object)
            ' The event's backing field is named eMan_Inv1CompletedEvent, formed by adding Event
            ' to the event name as Visual Basic does for every event.
            If (Not (Me.eMan_Inv1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Sender, Results, Error, Cancelled and UserState all reach the handler through
                ' the event and its args.
                RaiseEvent eMan_Inv1Completed(Me, New eMan_Inv1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same signature as eMan_Inv1. Only the operation name and SOAP action decide which
        ''' operation runs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_Password1", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_Password1(ByVal TempTable As String, ByVal TempSID As String) As String
            ' Differs from eMan_Inv1 only in the operation name here and in the SOAP action above.
            ' Passing TempTable and TempSID in swapped order still compiles, because both are
            ' strings.
            Dim results() As Object = Me.Invoke("eMan_Password1", New Object() {TempTable, TempSID})
            ' A Nothing reply from the service comes back as Nothing, not as an empty string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMan_Password1Async(ByVal TempTable As String, ByVal TempSID As String)
            ' Forwards with Nothing as the state, so only one stateless call can be in flight on
            ' the instance at a time.
            Me.eMan_Password1Async(TempTable, TempSID, Nothing)
        End Sub

        Public Overloads Sub eMan_Password1Async(ByVal TempTable As String, ByVal TempSID As String, ByVal userState As Object)
            If (Me.eMan_Password1OperationCompleted Is Nothing) Then
                ' Filled once per proxy instance; a new proxy instance starts with this field
                ' empty and creates its own delegate.
                Me.eMan_Password1OperationCompleted = AddressOf Me.OneMan_Password1OperationCompleted
            End If
            ' Returns before any reply. The caller learns the outcome only from
            ' eMan_Password1Completed, or not at all when no handler is attached.
            Me.InvokeAsync("eMan_Password1", New Object() {TempTable, TempSID}, Me.eMan_Password1OperationCompleted, userState)
        End Sub

        Private Sub OneMan_Password1OperationCompleted(ByVal arg As Object)
            ' Runs once per eMan_Password1Async call, whether the call succeeded, failed or was
            ' cancelled.
            If (Not (Me.eMan_Password1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive Error and Cancelled alongside the results, and a failed call
                ' carries no usable reply.
                RaiseEvent eMan_Password1Completed(Me, New eMan_Password1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' eMan_Password2 and eMan_Password3 have identical signatures. Swapping the name string in
        ''' Invoke would silently call the other operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_Password2", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_Password2(ByVal TempTable As String, ByVal TempSID As String, ByVal TempKey As String, ByVal TempSTR As String, ByVal TempTitle As String) As String
            ' Five strings in the order TempTable, TempSID, TempKey, TempSTR, TempTitle.
            ' eMan_AddPassword places the title before the key, so values cannot be copied across
            ' by position.
            Dim results() As Object = Me.Invoke("eMan_Password2", New Object() {TempTable, TempSID, TempKey, TempSTR, TempTitle})
            ' Returns the service's reply from index 0 of the one-element results array.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMan_Password2Async(ByVal TempTable As String, ByVal TempSID As String, ByVal TempKey As String, ByVal TempSTR As String, ByVal TempTitle As String)
            ' Forwards the five values and Nothing as the state.
            Me.eMan_Password2Async(TempTable, TempSID, TempKey, TempSTR, TempTitle, Nothing)
        End Sub

        Public Overloads Sub eMan_Password2Async(ByVal TempTable As String, ByVal TempSID As String, ByVal TempKey As String, ByVal TempSTR As String, ByVal TempTitle As String, ByVal userState As Object)
            If (Me.eMan_Password2OperationCompleted Is Nothing) Then
                ' Bound to OneMan_Password2OperationCompleted. Pointing it at the Password3
                ' handler would raise the wrong event for every Password2 reply.
                Me.eMan_Password2OperationCompleted = AddressOf Me.OneMan_Password2OperationCompleted
            End If
            ' The name string here must match the blocking method's name, as in eMan_Password2, or
            ' the base class cannot find the SOAP metadata to build the request.
            Me.InvokeAsync("eMan_Password2", New Object() {TempTable, TempSID, TempKey, TempSTR, TempTitle}, Me.eMan_Password2OperationCompleted, userState)
        End Sub

        Private Sub OneMan_Password2OperationCompleted(ByVal arg As Object)
            ' Completions of eMan_Password3Async never reach here, because each operation has its
            ' own delegate field.
            If (Not (Me.eMan_Password2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The args are always eMan_Password2CompletedEventArgs, even though eMan_Password3
                ' has the same parameters.
                RaiseEvent eMan_Password2Completed(Me, New eMan_Password2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Identical parameters to eMan_Password2. Keep the name string, the action and the method
        ''' name in agreement.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_Password3", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_Password3(ByVal TempTable As String, ByVal TempSID As String, ByVal TempKey As String, ByVal TempSTR As String, ByVal TempTitle As String) As String
            ' Same five values and order as eMan_Password2; only this name string and the SOAP
            ' action route the request to the other operation.
            Dim results() As Object = Me.Invoke("eMan_Password3", New Object() {TempTable, TempSID, TempKey, TempSTR, TempTitle})
            ' The reply string is returned without any check on its content.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMan_Password3Async(ByVal TempTable As String, ByVal TempSID As String, ByVal TempKey As String, ByVal TempSTR As String, ByVal TempTitle As String)
            ' Forwards with Nothing as the state. A pending stateless eMan_Password2Async makes
            ' this call throw ArgumentException.
            Me.eMan_Password3Async(TempTable, TempSID, TempKey, TempSTR, TempTitle, Nothing)
        End Sub

        Public Overloads Sub eMan_Password3Async(ByVal TempTable As String, ByVal TempSID As String, ByVal TempKey As String, ByVal TempSTR As String, ByVal TempTitle As String, ByVal userState As Object)
            If (Me.eMan_Password3OperationCompleted Is Nothing) Then
                ' The delegate is tied to the Password3 handler and to this instance, and it is
                ' created on the first asynchronous call only.
                Me.eMan_Password3OperationCompleted = AddressOf Me.OneMan_Password3OperationCompleted
            End If
            ' The argument array mirrors the blocking eMan_Password3 one element for element.
            Me.InvokeAsync("eMan_Password3", New Object() {TempTable, TempSID, TempKey, TempSTR, TempTitle}, Me.eMan_Password3OperationCompleted, userState)
        End Sub

        Private Sub OneMan_Password3OperationCompleted(ByVal arg As Object)
            ' Skips all work when eMan_Password3Completed has no handlers, so the reply and any
            ' Error in it are lost.
            If (Not (Me.eMan_Password3CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised with the same four outcome values in the same order as every other
                ' handler in the class.
                RaiseEvent eMan_Password3Completed(Me, New eMan_Password3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Fifteen parameters, including four Booleans in a fixed order: SmsImm, SmsOverdue,
        ''' EmailImm, EMailOver. Reordering them in either argument array sends each flag to the
        ''' wrong element. TempDate1 and TempDate2 are strings, so no date format is checked on this
        ''' side.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_AddINV", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_AddINV(ByVal TempTable As String, ByVal TempSID As String, ByVal TempName As String, ByVal TempINV As String, ByVal TempAdd As String, ByVal TempVenue As String, ByVal TempType As String, ByVal TempDate1 As String, ByVal TempDate2 As String, ByVal TempMobile As String, ByVal SmsImm As Boolean, ByVal SmsOverdue As Boolean, ByVal EmailImm As Boolean, ByVal EMailOver As Boolean, ByVal AlertComp As String) As String
            ' This array and the one in eMan_AddINVAsync must list the same fifteen values in the
            ' same order.
            Dim results() As Object = Me.Invoke("eMan_AddINV", New Object() {TempTable, TempSID, TempName, TempINV, TempAdd, TempVenue, TempType, TempDate1, TempDate2, TempMobile, SmsImm, SmsOverdue, EmailImm, EMailOver, AlertComp})
            ' TempDate1 and TempDate2 arrive as whatever text the caller formatted. The reply
            ' string is returned as is.
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' The request element names come from the blocking eMan_AddINV's parameters, because the
        ''' name string selects its metadata, so this overload's parameter names matter only to
        ''' callers using named arguments.
        ''' </summary>
        Public Overloads Sub eMan_AddINVAsync(ByVal TempTable As String, ByVal TempSID As String, ByVal TempName As String, ByVal TempINV As String, ByVal TempAdd As String, ByVal TempVenue As String, ByVal TempType As String, ByVal TempDate1 As String, ByVal TempDate2 As String, ByVal TempMobile As String, ByVal SmsImm As Boolean, ByVal SmsOverdue As Boolean, ByVal EmailImm As Boolean, ByVal EMailOver As Boolean, ByVal AlertComp As String)
            ' Forwards all fifteen values and adds Nothing as the sixteenth, the state.
            Me.eMan_AddINVAsync(TempTable, TempSID, TempName, TempINV, TempAdd, TempVenue, TempType, TempDate1, TempDate2, TempMobile, SmsImm, SmsOverdue, EmailImm, EMailOver, AlertComp, Nothing)
        End Sub

        Public Overloads Sub eMan_AddINVAsync(ByVal TempTable As String, ByVal TempSID As String, ByVal TempName As String, ByVal TempINV As String, ByVal TempAdd As String, ByVal TempVenue As String, ByVal TempType As String, ByVal TempDate1 As String, ByVal TempDate2 As String, ByVal TempMobile As String, ByVal SmsImm As Boolean, ByVal SmsOverdue As Boolean, ByVal EmailImm As Boolean, ByVal EMailOver As Boolean, ByVal AlertComp As String, ByVal userState As Object)
            If (Me.eMan_AddINVOperationCompleted Is Nothing) Then
                ' Created once, on the first eMan_AddINVAsync call, and reused for every later
                ' one.
                Me.eMan_AddINVOperationCompleted = AddressOf Me.OneMan_AddINVOperationCompleted
            End If
            ' Each Boolean is written as true or false in the request, whatever the culture of the
            ' calling thread.
            Me.InvokeAsync("eMan_AddINV", New Object() {TempTable, TempSID, TempName, TempINV, TempAdd, TempVenue, TempType, TempDate1, TempDate2, TempMobile, SmsImm, SmsOverdue, EmailImm, EMailOver, AlertComp}, Me.eMan_AddINVOperationCompleted, userState)
        End Sub

        Private Sub OneMan_AddINVOperationCompleted(ByVal arg As Object)
            ' With no handler, the outcome of an eMan_AddINVAsync call is discarded silently here.
            If (Not (Me.eMan_AddINVCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Results array of a successful call holds the reply string at index 0, and
                ' nothing else.
                RaiseEvent eMan_AddINVCompleted(Me, New eMan_AddINVCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The element name comes from the lowercase c in Tempclient, and XML element names are
        ''' case-sensitive. Renaming this parameter to match TempClient elsewhere would change the
        ''' request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_ChkAuth", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_ChkAuth(ByVal AppCode As String, ByVal IEMI As String, ByVal Tempclient As String, ByVal TempUser As String) As String
            ' Four strings in the order AppCode, IEMI, Tempclient, TempUser. The first two match
            ' ChkAuth, followed by the client and user values.
            Dim results() As Object = Me.Invoke("eMan_ChkAuth", New Object() {AppCode, IEMI, Tempclient, TempUser})
            ' A reply missing from the response gives Nothing here.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMan_ChkAuthAsync(ByVal AppCode As String, ByVal IEMI As String, ByVal Tempclient As String, ByVal TempUser As String)
            ' Forwards with Nothing as the state, so the call it starts is cancelled only by
            ' CancelAsync(Nothing).
            Me.eMan_ChkAuthAsync(AppCode, IEMI, Tempclient, TempUser, Nothing)
        End Sub

        Public Overloads Sub eMan_ChkAuthAsync(ByVal AppCode As String, ByVal IEMI As String, ByVal Tempclient As String, ByVal TempUser As String, ByVal userState As Object)
            If (Me.eMan_ChkAuthOperationCompleted Is Nothing) Then
                ' The handler, OneMan_ChkAuthOperationCompleted, differs from the one for ChkAuth,
                ' so the two operations raise separate events.
                Me.eMan_ChkAuthOperationCompleted = AddressOf Me.OneMan_ChkAuthOperationCompleted
            End If
            ' The array repeats the blocking call's order; the lowercase Tempclient affects only
            ' the element name, not the position.
            Me.InvokeAsync("eMan_ChkAuth", New Object() {AppCode, IEMI, Tempclient, TempUser}, Me.eMan_ChkAuthOperationCompleted, userState)
        End Sub

        Private Sub OneMan_ChkAuthOperationCompleted(ByVal arg As Object)
            ' Reads the backing field eMan_ChkAuthCompletedEvent at the moment the reply is
            ' posted.
            If (Not (Me.eMan_ChkAuthCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers added to ChkAuthCompleted are not called for this operation; only
                ' eMan_ChkAuthCompleted is raised.
                RaiseEvent eMan_ChkAuthCompleted(Me, New eMan_ChkAuthCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' IEMI is first here, before the client id and name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMAN_AddAuth", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMAN_AddAuth(ByVal IEMI As String, ByVal TempClientID As String, ByVal TempName As String) As String
            ' Three strings in the order IEMI, TempClientID, TempName, which eMan_VerAcc repeats
            ' with different element names.
            Dim results() As Object = Me.Invoke("eMAN_AddAuth", New Object() {IEMI, TempClientID, TempName})
            ' The reply comes back from index 0 as a string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMAN_AddAuthAsync(ByVal IEMI As String, ByVal TempClientID As String, ByVal TempName As String)
            ' Forwards with Nothing as the state.
            Me.eMAN_AddAuthAsync(IEMI, TempClientID, TempName, Nothing)
        End Sub

        Public Overloads Sub eMAN_AddAuthAsync(ByVal IEMI As String, ByVal TempClientID As String, ByVal TempName As String, ByVal userState As Object)
            If (Me.eMAN_AddAuthOperationCompleted Is Nothing) Then
                ' The handler name keeps the upper case MAN of the operation, as in
                ' OneMAN_AddAuthOperationCompleted.
                Me.eMAN_AddAuthOperationCompleted = AddressOf Me.OneMAN_AddAuthOperationCompleted
            End If
            ' The name string eMAN_AddAuth differs in case from eMan_ChkAuth and eMan_VerAcc and
            ' must match the method name exactly.
            Me.InvokeAsync("eMAN_AddAuth", New Object() {IEMI, TempClientID, TempName}, Me.eMAN_AddAuthOperationCompleted, userState)
        End Sub

        Private Sub OneMAN_AddAuthOperationCompleted(ByVal arg As Object)
            ' Nothing is allocated when no eMAN_AddAuthCompleted handler is attached.
            If (Not (Me.eMAN_AddAuthCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises eMAN_AddAuthCompleted, not AddAuthCompleted; the two operations report
                ' through separate events.
                RaiseEvent eMAN_AddAuthCompleted(Me, New eMAN_AddAuthCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same three-value shape as eMAN_AddAuth. The third value is TempUserName, not a display
        ''' name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_VerAcc", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_VerAcc(ByVal IEMI As String, ByVal ClientID As String, ByVal TempUserName As String) As String
            ' Sends ClientID and TempUserName as element names, where eMAN_AddAuth uses
            ' TempClientID and TempName in the same places.
            Dim results() As Object = Me.Invoke("eMan_VerAcc", New Object() {IEMI, ClientID, TempUserName})
            ' Returns the reply string without interpretation.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMan_VerAccAsync(ByVal IEMI As String, ByVal ClientID As String, ByVal TempUserName As String)
            ' Forwards with Nothing as the state, so overlapping this with another stateless call
            ' throws ArgumentException.
            Me.eMan_VerAccAsync(IEMI, ClientID, TempUserName, Nothing)
        End Sub

        Public Overloads Sub eMan_VerAccAsync(ByVal IEMI As String, ByVal ClientID As String, ByVal TempUserName As String, ByVal userState As Object)
            If (Me.eMan_VerAccOperationCompleted Is Nothing) Then
                ' Created once and kept for the life of the instance.
                Me.eMan_VerAccOperationCompleted = AddressOf Me.OneMan_VerAccOperationCompleted
            End If
            ' Same three values in the same order as the blocking eMan_VerAcc.
            Me.InvokeAsync("eMan_VerAcc", New Object() {IEMI, ClientID, TempUserName}, Me.eMan_VerAccOperationCompleted, userState)
        End Sub

        Private Sub OneMan_VerAccOperationCompleted(ByVal arg As Object)
            ' A handler removed before the reply arrives is no longer called, because the field is
            ' read only at completion.
            If (Not (Me.eMan_VerAccCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The UserState given to eMan_VerAccAsync comes back unchanged in the args.
                RaiseEvent eMan_VerAccCompleted(Me, New eMan_VerAccCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The parameter order is TempTitle, TempPass, TempKey. eMan_Password2 instead takes
        ''' TempKey before TempSTR and TempTitle, so values cannot be copied between the two by
        ''' position.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_AddPassword", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_AddPassword(ByVal TempTable As String, ByVal TempSID As String, ByVal TempTitle As String, ByVal TempPass As String, ByVal TempKey As String) As String
            ' Five strings, with TempPass between the title and the key. Nothing for any of them
            ' omits its element.
            Dim results() As Object = Me.Invoke("eMan_AddPassword", New Object() {TempTable, TempSID, TempTitle, TempPass, TempKey})
            ' The reply string is returned as is.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMan_AddPasswordAsync(ByVal TempTable As String, ByVal TempSID As String, ByVal TempTitle As String, ByVal TempPass As String, ByVal TempKey As String)
            ' Forwards with Nothing as the state.
            Me.eMan_AddPasswordAsync(TempTable, TempSID, TempTitle, TempPass, TempKey, Nothing)
        End Sub

        Public Overloads Sub eMan_AddPasswordAsync(ByVal TempTable As String, ByVal TempSID As String, ByVal TempTitle As String, ByVal TempPass As String, ByVal TempKey As String, ByVal userState As Object)
            If (Me.eMan_AddPasswordOperationCompleted Is Nothing) Then
                ' The delegate field is only assigned here and never reset.
                Me.eMan_AddPasswordOperationCompleted = AddressOf Me.OneMan_AddPasswordOperationCompleted
            End If
            ' The order TempTable, TempSID, TempTitle, TempPass, TempKey must stay the same as in
            ' the blocking call, since all five are strings and a swap would go unnoticed.
            Me.InvokeAsync("eMan_AddPassword", New Object() {TempTable, TempSID, TempTitle, TempPass, TempKey}, Me.eMan_AddPasswordOperationCompleted, userState)
        End Sub

        Private Sub OneMan_AddPasswordOperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no one listens to eMan_AddPasswordCompleted.
            If (Not (Me.eMan_AddPasswordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised once per completed call, in the context where eMan_AddPasswordAsync was
                ' started.
                RaiseEvent eMan_AddPasswordCompleted(Me, New eMan_AddPasswordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' CC and CustID lead every PDCase and MDAiTAX_RetStat operation. The third value is PDType
        ''' here and UID in eMAN_PDCase2.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMAN_PDCase1", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMAN_PDCase1(ByVal CC As String, ByVal CustID As String, ByVal PDType As String) As String
            ' Three strings in the order CC, CustID, PDType. MDAiTAX_RetStat takes the same first
            ' two values with Tempcode third.
            Dim results() As Object = Me.Invoke("eMAN_PDCase1", New Object() {CC, CustID, PDType})
            ' Returns the reply string from the one-element results array.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMAN_PDCase1Async(ByVal CC As String, ByVal CustID As String, ByVal PDType As String)
            ' Forwards with Nothing as the state.
            Me.eMAN_PDCase1Async(CC, CustID, PDType, Nothing)
        End Sub

        Public Overloads Sub eMAN_PDCase1Async(ByVal CC As String, ByVal CustID As String, ByVal PDType As String, ByVal userState As Object)
            If (Me.eMAN_PDCase1OperationCompleted Is Nothing) Then
                ' The handler name keeps the operation's upper case MAN.
                Me.eMAN_PDCase1OperationCompleted = AddressOf Me.OneMAN_PDCase1OperationCompleted
            End If
            ' Values are bound by position, so CC must come first, as in the blocking
            ' eMAN_PDCase1.
            Me.InvokeAsync("eMAN_PDCase1", New Object() {CC, CustID, PDType}, Me.eMAN_PDCase1OperationCompleted, userState)
        End Sub

        Private Sub OneMAN_PDCase1OperationCompleted(ByVal arg As Object)
            ' The check costs one field read per completion when no handler is attached.
            If (Not (Me.eMAN_PDCase1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' eMAN_PDCase1CompletedEventArgs gets the raw outcome; this handler adds nothing
                ' to it.
                RaiseEvent eMAN_PDCase1Completed(Me, New eMAN_PDCase1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' TempType is passed as a string, so the service decides how it is interpreted.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_Task1", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_Task1(ByVal TempTable As String, ByVal TempSID As String, ByVal TempType As String) As String
            ' Three strings. TempType goes third, after the TempTable and TempSID pair that opens
            ' this group of operations.
            Dim results() As Object = Me.Invoke("eMan_Task1", New Object() {TempTable, TempSID, TempType})
            ' A reply element absent from the response yields Nothing here.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMan_Task1Async(ByVal TempTable As String, ByVal TempSID As String, ByVal TempType As String)
            ' Stateless forwarding overload; only CancelAsync(Nothing) can cancel its call.
            Me.eMan_Task1Async(TempTable, TempSID, TempType, Nothing)
        End Sub

        Public Overloads Sub eMan_Task1Async(ByVal TempTable As String, ByVal TempSID As String, ByVal TempType As String, ByVal userState As Object)
            If (Me.eMan_Task1OperationCompleted Is Nothing) Then
                ' Bound once to OneMan_Task1OperationCompleted for this instance.
                Me.eMan_Task1OperationCompleted = AddressOf Me.OneMan_Task1OperationCompleted
            End If
            ' Same three values in the same order as eMan_Task1.
            Me.InvokeAsync("eMan_Task1", New Object() {TempTable, TempSID, TempType}, Me.eMan_Task1OperationCompleted, userState)
        End Sub

        Private Sub OneMan_Task1OperationCompleted(ByVal arg As Object)
            ' Without handlers the outcome is discarded, and the caller gets no signal of success
            ' or failure.
            If (Not (Me.eMan_Task1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises eMan_Task1Completed with the reply, error, cancelled flag and state.
                RaiseEvent eMan_Task1Completed(Me, New eMan_Task1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' SCODE is upper case here. Since element names come from parameter names, its casing must
        ''' stay as the service expects.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_TaskCur", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_TaskCur(ByVal TempTable As String, ByVal TempSID As String, ByVal SCODE As String) As String
            ' SCODE goes third, after TempTable and TempSID. The reply string is returned at the
            ' next line.
            Dim results() As Object = Me.Invoke("eMan_TaskCur", New Object() {TempTable, TempSID, SCODE})
            ' The cast uses results(0), the only element.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMan_TaskCurAsync(ByVal TempTable As String, ByVal TempSID As String, ByVal SCODE As String)
            ' Forwards with Nothing as the state.
            Me.eMan_TaskCurAsync(TempTable, TempSID, SCODE, Nothing)
        End Sub

        Public Overloads Sub eMan_TaskCurAsync(ByVal TempTable As String, ByVal TempSID As String, ByVal SCODE As String, ByVal userState As Object)
            If (Me.eMan_TaskCurOperationCompleted Is Nothing) Then
                ' Created on the first eMan_TaskCurAsync call only.
                Me.eMan_TaskCurOperationCompleted = AddressOf Me.OneMan_TaskCurOperationCompleted
            End If
            ' The array order matches the blocking eMan_TaskCur, so both paths send identical
            ' requests.
            Me.InvokeAsync("eMan_TaskCur", New Object() {TempTable, TempSID, SCODE}, Me.eMan_TaskCurOperationCompleted, userState)
        End Sub

        Private Sub OneMan_TaskCurOperationCompleted(ByVal arg As Object)
            ' Checks for handlers at completion time, not at call time.
            If (Not (Me.eMan_TaskCurCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event is raised on the context captured when eMan_TaskCurAsync was called.
                RaiseEvent eMan_TaskCurCompleted(Me, New eMan_TaskCurCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Seven parameters. Temp_D_S keeps its underscores because it becomes an element name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMan_TaskOption", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMan_TaskOption(ByVal TempTable As String, ByVal TempRID As String, ByVal TempRType As String, ByVal Temp_D_S As String, ByVal TempRemark As String, ByVal TempTime As String, ByVal SCODE As String) As String
            ' Unlike the other operations that start with TempTable, the second value here is
            ' TempRID rather than TempSID, and SCODE comes last of the seven.
            Dim results() As Object = Me.Invoke("eMan_TaskOption", New Object() {TempTable, TempRID, TempRType, Temp_D_S, TempRemark, TempTime, SCODE})
            ' Returns the service's string reply.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMan_TaskOptionAsync(ByVal TempTable As String, ByVal TempRID As String, ByVal TempRType As String, ByVal Temp_D_S As String, ByVal TempRemark As String, ByVal TempTime As String, ByVal SCODE As String)
            ' Forwards the seven values and Nothing as the state.
            Me.eMan_TaskOptionAsync(TempTable, TempRID, TempRType, Temp_D_S, TempRemark, TempTime, SCODE, Nothing)
        End Sub

        Public Overloads Sub eMan_TaskOptionAsync(ByVal TempTable As String, ByVal TempRID As String, ByVal TempRType As String, ByVal Temp_D_S As String, ByVal TempRemark As String, ByVal TempTime As String, ByVal SCODE As String, ByVal userState As Object)
            If (Me.eMan_TaskOptionOperationCompleted Is Nothing) Then
                ' Filled once, then reused by every later eMan_TaskOptionAsync call.
                Me.eMan_TaskOptionOperationCompleted = AddressOf Me.OneMan_TaskOptionOperationCompleted
            End If
            ' Seven strings, so a misplaced value still compiles and goes to the wrong element;
            ' the order must follow the blocking call exactly.
            Me.InvokeAsync("eMan_TaskOption", New Object() {TempTable, TempRID, TempRType, Temp_D_S, TempRemark, TempTime, SCODE}, Me.eMan_TaskOptionOperationCompleted, userState)
        End Sub

        Private Sub OneMan_TaskOptionOperationCompleted(ByVal arg As Object)
            ' With no eMan_TaskOptionCompleted handler, this completion is dropped.
            If (Not (Me.eMan_TaskOptionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers see Results, Error, Cancelled and UserState exactly as the base class
                ' reported them.
                RaiseEvent eMan_TaskOptionCompleted(Me, New eMan_TaskOptionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same shape as eMAN_PDCase1 but with UID in the third place.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMAN_PDCase2", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMAN_PDCase2(ByVal CC As String, ByVal CustID As String, ByVal UID As String) As String
            ' Three strings in the order CC, CustID, UID, the same first three values that
            ' eMAN_AddPDCase takes.
            Dim results() As Object = Me.Invoke("eMAN_PDCase2", New Object() {CC, CustID, UID})
            ' The reply is returned from index 0.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMAN_PDCase2Async(ByVal CC As String, ByVal CustID As String, ByVal UID As String)
            ' Forwards with Nothing as the state.
            Me.eMAN_PDCase2Async(CC, CustID, UID, Nothing)
        End Sub

        Public Overloads Sub eMAN_PDCase2Async(ByVal CC As String, ByVal CustID As String, ByVal UID As String, ByVal userState As Object)
            If (Me.eMAN_PDCase2OperationCompleted Is Nothing) Then
                ' The handler name keeps upper case MAN, as the operation does.
                Me.eMAN_PDCase2OperationCompleted = AddressOf Me.OneMAN_PDCase2OperationCompleted
            End If
            ' Positions match the blocking eMAN_PDCase2; UID is third.
            Me.InvokeAsync("eMAN_PDCase2", New Object() {CC, CustID, UID}, Me.eMAN_PDCase2OperationCompleted, userState)
        End Sub

        Private Sub OneMAN_PDCase2OperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.eMAN_PDCase2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises eMAN_PDCase2Completed, separate from eMAN_PDCase1Completed.
                RaiseEvent eMAN_PDCase2Completed(Me, New eMAN_PDCase2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The parameter is named SID here rather than TempSID, and that name is what goes on the
        ''' wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMAN_Notes", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMAN_Notes(ByVal TempTable As String, ByVal SID As String) As String
            ' Two strings, TempTable and SID, the same pair that opens eMAN_AddNotes.
            Dim results() As Object = Me.Invoke("eMAN_Notes", New Object() {TempTable, SID})
            ' A missing reply element yields Nothing.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMAN_NotesAsync(ByVal TempTable As String, ByVal SID As String)
            ' Forwards with Nothing as the state.
            Me.eMAN_NotesAsync(TempTable, SID, Nothing)
        End Sub

        Public Overloads Sub eMAN_NotesAsync(ByVal TempTable As String, ByVal SID As String, ByVal userState As Object)
            If (Me.eMAN_NotesOperationCompleted Is Nothing) Then
                ' Created once and kept for the instance's lifetime.
                Me.eMAN_NotesOperationCompleted = AddressOf Me.OneMAN_NotesOperationCompleted
            End If
            ' The array matches the blocking call, with the element name SID taken from that
            ' method's parameter.
            Me.InvokeAsync("eMAN_Notes", New Object() {TempTable, SID}, Me.eMAN_NotesOperationCompleted, userState)
        End Sub

        Private Sub OneMAN_NotesOperationCompleted(ByVal arg As Object)
            ' Reads the backing field eMAN_NotesCompletedEvent when the reply is posted.
            If (Not (Me.eMAN_NotesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive the raw Results array inside eMAN_NotesCompletedEventArgs.
                RaiseEvent eMAN_NotesCompleted(Me, New eMAN_NotesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Nine parameters. Dates and times go as separate strings, with no format check here, and
        ''' TempClosed is the only Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMAN_AddPDCase", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMAN_AddPDCase(ByVal CC As String, ByVal CustID As String, ByVal UID As String, ByVal TempCDate As String, ByVal TempCTime As String, ByVal TempNDate As String, ByVal TempNTime As String, ByVal TempRem As String, ByVal TempClosed As Boolean) As String
            ' TempClosed is the ninth and last value. The dates and times go as the strings the
            ' caller built.
            Dim results() As Object = Me.Invoke("eMAN_AddPDCase", New Object() {CC, CustID, UID, TempCDate, TempCTime, TempNDate, TempNTime, TempRem, TempClosed})
            ' Returns the service's reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMAN_AddPDCaseAsync(ByVal CC As String, ByVal CustID As String, ByVal UID As String, ByVal TempCDate As String, ByVal TempCTime As String, ByVal TempNDate As String, ByVal TempNTime As String, ByVal TempRem As String, ByVal TempClosed As Boolean)
            ' Forwards all nine values and Nothing as the state.
            Me.eMAN_AddPDCaseAsync(CC, CustID, UID, TempCDate, TempCTime, TempNDate, TempNTime, TempRem, TempClosed, Nothing)
        End Sub

        Public Overloads Sub eMAN_AddPDCaseAsync(ByVal CC As String, ByVal CustID As String, ByVal UID As String, ByVal TempCDate As String, ByVal TempCTime As String, ByVal TempNDate As String, ByVal TempNTime As String, ByVal TempRem As String, ByVal TempClosed As Boolean, ByVal userState As Object)
            If (Me.eMAN_AddPDCaseOperationCompleted Is Nothing) Then
                ' Assigned once, on the first asynchronous call.
                Me.eMAN_AddPDCaseOperationCompleted = AddressOf Me.OneMAN_AddPDCaseOperationCompleted
            End If
            ' TempClosed is written as true or false, in the same ninth position as in the
            ' blocking call.
            Me.InvokeAsync("eMAN_AddPDCase", New Object() {CC, CustID, UID, TempCDate, TempCTime, TempNDate, TempNTime, TempRem, TempClosed}, Me.eMAN_AddPDCaseOperationCompleted, userState)
        End Sub

        Private Sub OneMAN_AddPDCaseOperationCompleted(ByVal arg As Object)
            ' The completion is discarded when no one listens to eMAN_AddPDCaseCompleted.
            If (Not (Me.eMAN_AddPDCaseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised once for each eMAN_AddPDCaseAsync call that ends.
                RaiseEvent eMAN_AddPDCaseCompleted(Me, New eMAN_AddPDCaseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' TempPass is sent as an ordinary string element alongside the note title and description.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/eMAN_AddNotes", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function eMAN_AddNotes(ByVal TempTable As String, ByVal SID As String, ByVal TempTitle As String, ByVal TempDesc As String, ByVal TempPass As String) As String
            ' Five strings in the order TempTable, SID, TempTitle, TempDesc, TempPass. TempDesc
            ' can hold any text, and XML serialization escapes characters such as < and & on the
            ' way out.
            Dim results() As Object = Me.Invoke("eMAN_AddNotes", New Object() {TempTable, SID, TempTitle, TempDesc, TempPass})
            ' Returns the reply as a string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub eMAN_AddNotesAsync(ByVal TempTable As String, ByVal SID As String, ByVal TempTitle As String, ByVal TempDesc As String, ByVal TempPass As String)
            ' Forwards with Nothing as the state.
            Me.eMAN_AddNotesAsync(TempTable, SID, TempTitle, TempDesc, TempPass, Nothing)
        End Sub

        Public Overloads Sub eMAN_AddNotesAsync(ByVal TempTable As String, ByVal SID As String, ByVal TempTitle As String, ByVal TempDesc As String, ByVal TempPass As String, ByVal userState As Object)
            If (Me.eMAN_AddNotesOperationCompleted Is Nothing) Then
                ' Created on first use and never reset.
                Me.eMAN_AddNotesOperationCompleted = AddressOf Me.OneMAN_AddNotesOperationCompleted
            End If
            ' Same five values in the same order as the blocking eMAN_AddNotes.
            Me.InvokeAsync("eMAN_AddNotes", New Object() {TempTable, SID, TempTitle, TempDesc, TempPass}, Me.eMAN_AddNotesOperationCompleted, userState)
        End Sub

        Private Sub OneMAN_AddNotesOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the reply and any error are dropped here.
            If (Not (Me.eMAN_AddNotesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Sender and args reach each handler in the order the handlers were added.
                RaiseEvent eMAN_AddNotesCompleted(Me, New eMAN_AddNotesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes no parameters and returns the service's string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/iTAX_Index1", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function iTAX_Index1() As String
            ' The zero-length array sends an empty iTAX_Index1 element as the request body.
            Dim results() As Object = Me.Invoke("iTAX_Index1", New Object(-1) {})
            ' Returns the reply string; Nothing when the response carries no return element.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub iTAX_Index1Async()
            ' Forwards with Nothing as the state.
            Me.iTAX_Index1Async(Nothing)
        End Sub

        Public Overloads Sub iTAX_Index1Async(ByVal userState As Object)
            If (Me.iTAX_Index1OperationCompleted Is Nothing) Then
                ' Created once for this instance.
                Me.iTAX_Index1OperationCompleted = AddressOf Me.OniTAX_Index1OperationCompleted
            End If
            ' Like HelloWorldAsync, this passes a zero-length argument array.
            Me.InvokeAsync("iTAX_Index1", New Object(-1) {}, Me.iTAX_Index1OperationCompleted, userState)
        End Sub

        Private Sub OniTAX_Index1OperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.iTAX_Index1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises iTAX_Index1Completed with the four outcome values.
                RaiseEvent iTAX_Index1Completed(Me, New iTAX_Index1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' iTAX_Index2 and iTAX_Index3 share an identical signature. Only the operation name and
        ''' action separate them. Cost is a String, so no numeric parsing happens on this side.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/iTAX_Index2", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function iTAX_Index2(ByVal Date1 As String, ByVal Date2 As String, ByVal Cost As String) As String
            ' Three strings in the order Date1, Date2, Cost. Dates go as text, so their format is
            ' whatever the caller supplies.
            Dim results() As Object = Me.Invoke("iTAX_Index2", New Object() {Date1, Date2, Cost})
            ' Returns the service's reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub iTAX_Index2Async(ByVal Date1 As String, ByVal Date2 As String, ByVal Cost As String)
            ' Forwards with Nothing as the state.
            Me.iTAX_Index2Async(Date1, Date2, Cost, Nothing)
        End Sub

        Public Overloads Sub iTAX_Index2Async(ByVal Date1 As String, ByVal Date2 As String, ByVal Cost As String, ByVal userState As Object)
            If (Me.iTAX_Index2OperationCompleted Is Nothing) Then
                ' Bound once to the Index2 handler.
                Me.iTAX_Index2OperationCompleted = AddressOf Me.OniTAX_Index2OperationCompleted
            End If
            ' The name string here must read iTAX_Index2; iTAX_Index3 would send the same values
            ' to the other operation.
            Me.InvokeAsync("iTAX_Index2", New Object() {Date1, Date2, Cost}, Me.iTAX_Index2OperationCompleted, userState)
        End Sub

        Private Sub OniTAX_Index2OperationCompleted(ByVal arg As Object)
            ' Completions of iTAX_Index3Async never arrive here, because each has its own delegate
            ' field.
            If (Not (Me.iTAX_Index2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised with iTAX_Index2CompletedEventArgs.
                RaiseEvent iTAX_Index2Completed(Me, New iTAX_Index2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Identical parameters to iTAX_Index2. Keep the name string, the action and the method
        ''' name in agreement.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/iTAX_Index3", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function iTAX_Index3(ByVal Date1 As String, ByVal Date2 As String, ByVal Cost As String) As String
            ' Same three strings as iTAX_Index2, routed by this name string and the action above.
            Dim results() As Object = Me.Invoke("iTAX_Index3", New Object() {Date1, Date2, Cost})
            ' Returns the reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub iTAX_Index3Async(ByVal Date1 As String, ByVal Date2 As String, ByVal Cost As String)
            ' Forwards with Nothing as the state; it cannot overlap a stateless iTAX_Index2Async
            ' on the same instance.
            Me.iTAX_Index3Async(Date1, Date2, Cost, Nothing)
        End Sub

        Public Overloads Sub iTAX_Index3Async(ByVal Date1 As String, ByVal Date2 As String, ByVal Cost As String, ByVal userState As Object)
            If (Me.iTAX_Index3OperationCompleted Is Nothing) Then
                ' Created on the first iTAX_Index3Async call.
                Me.iTAX_Index3OperationCompleted = AddressOf Me.OniTAX_Index3OperationCompleted
            End If
            ' The argument order matches the blocking iTAX_Index3.
            Me.InvokeAsync("iTAX_Index3", New Object() {Date1, Date2, Cost}, Me.iTAX_Index3OperationCompleted, userState)
        End Sub

        Private Sub OniTAX_Index3OperationCompleted(ByVal arg As Object)
            ' No work is done when no handler is attached.
            If (Not (Me.iTAX_Index3CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises iTAX_Index3Completed only.
                RaiseEvent iTAX_Index3Completed(Me, New iTAX_Index3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes no parameters, like iTAX_Index1.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/iTAX_ROC1", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function iTAX_ROC1() As String
            ' The empty array sends an empty iTAX_ROC1 element as the request body.
            Dim results() As Object = Me.Invoke("iTAX_ROC1", New Object(-1) {})
            ' Returns the reply string from index 0.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub iTAX_ROC1Async()
            ' Forwards with Nothing as the state.
            Me.iTAX_ROC1Async(Nothing)
        End Sub

        Public Overloads Sub iTAX_ROC1Async(ByVal userState As Object)
            If (Me.iTAX_ROC1OperationCompleted Is Nothing) Then
                ' Created once per instance.
                Me.iTAX_ROC1OperationCompleted = AddressOf Me.OniTAX_ROC1OperationCompleted
            End If
            ' The zero-length array mirrors the blocking iTAX_ROC1.
            Me.InvokeAsync("iTAX_ROC1", New Object(-1) {}, Me.iTAX_ROC1OperationCompleted, userState)
        End Sub

        Private Sub OniTAX_ROC1OperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.iTAX_ROC1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised on the context captured at the iTAX_ROC1Async call.
                RaiseEvent iTAX_ROC1Completed(Me, New iTAX_ROC1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Two string arguments, passed in the order Auth1 then Auth2.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/iTAX_ROC2", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function iTAX_ROC2(ByVal Auth1 As String, ByVal Auth2 As String) As String
            ' Two strings, Auth1 then Auth2. Swapping them compiles but sends each value under the
            ' other element name.
            Dim results() As Object = Me.Invoke("iTAX_ROC2", New Object() {Auth1, Auth2})
            ' Returns the service's reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub iTAX_ROC2Async(ByVal Auth1 As String, ByVal Auth2 As String)
            ' Forwards with Nothing as the state.
            Me.iTAX_ROC2Async(Auth1, Auth2, Nothing)
        End Sub

        Public Overloads Sub iTAX_ROC2Async(ByVal Auth1 As String, ByVal Auth2 As String, ByVal userState As Object)
            If (Me.iTAX_ROC2OperationCompleted Is Nothing) Then
                ' Assigned once, then reused.
                Me.iTAX_ROC2OperationCompleted = AddressOf Me.OniTAX_ROC2OperationCompleted
            End If
            ' Same order as the blocking iTAX_ROC2.
            Me.InvokeAsync("iTAX_ROC2", New Object() {Auth1, Auth2}, Me.iTAX_ROC2OperationCompleted, userState)
        End Sub

        Private Sub OniTAX_ROC2OperationCompleted(ByVal arg As Object)
            ' A handler must be attached before the reply arrives to see it.
            If (Not (Me.iTAX_ROC2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises iTAX_ROC2Completed with the raw outcome.
                RaiseEvent iTAX_ROC2Completed(Me, New iTAX_ROC2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' A single string argument. The result is returned as the service's raw string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/iTAX_MISC", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function iTAX_MISC(ByVal TempType As String) As String
            ' One string, TempType, sent as the only child of the iTAX_MISC element.
            Dim results() As Object = Me.Invoke("iTAX_MISC", New Object() {TempType})
            ' Returns the reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub iTAX_MISCAsync(ByVal TempType As String)
            ' Forwards with Nothing as the state.
            Me.iTAX_MISCAsync(TempType, Nothing)
        End Sub

        Public Overloads Sub iTAX_MISCAsync(ByVal TempType As String, ByVal userState As Object)
            If (Me.iTAX_MISCOperationCompleted Is Nothing) Then
                ' Created on first use.
                Me.iTAX_MISCOperationCompleted = AddressOf Me.OniTAX_MISCOperationCompleted
            End If
            ' A one-element array, matching the blocking call.
            Me.InvokeAsync("iTAX_MISC", New Object() {TempType}, Me.iTAX_MISCOperationCompleted, userState)
        End Sub

        Private Sub OniTAX_MISCOperationCompleted(ByVal arg As Object)
            ' The completion is discarded when no one listens.
            If (Not (Me.iTAX_MISCCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises iTAX_MISCCompleted.
                RaiseEvent iTAX_MISCCompleted(Me, New iTAX_MISCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The order is CPLNo, AppCode, IEMI, TempType, ClientID. ClientID is last here but first
        ''' in ClientDetail.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/ClientCallHistory", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ClientCallHistory(ByVal CPLNo As String, ByVal AppCode As String, ByVal IEMI As String, ByVal TempType As String, ByVal ClientID As String) As String
            ' Five strings in the order CPLNo, AppCode, IEMI, TempType, ClientID.
            Dim results() As Object = Me.Invoke("ClientCallHistory", New Object() {CPLNo, AppCode, IEMI, TempType, ClientID})
            ' Returns the service's reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub ClientCallHistoryAsync(ByVal CPLNo As String, ByVal AppCode As String, ByVal IEMI As String, ByVal TempType As String, ByVal ClientID As String)
            ' Forwards with Nothing as the state.
            Me.ClientCallHistoryAsync(CPLNo, AppCode, IEMI, TempType, ClientID, Nothing)
        End Sub

        Public Overloads Sub ClientCallHistoryAsync(ByVal CPLNo As String, ByVal AppCode As String, ByVal IEMI As String, ByVal TempType As String, ByVal ClientID As String, ByVal userState As Object)
            If (Me.ClientCallHistoryOperationCompleted Is Nothing) Then
                ' Created once and kept.
                Me.ClientCallHistoryOperationCompleted = AddressOf Me.OnClientCallHistoryOperationCompleted
            End If
            ' ClientID stays last here, as in the blocking ClientCallHistory.
            Me.InvokeAsync("ClientCallHistory", New Object() {CPLNo, AppCode, IEMI, TempType, ClientID}, Me.ClientCallHistoryOperationCompleted, userState)
        End Sub

        Private Sub OnClientCallHistoryOperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.ClientCallHistoryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises ClientCallHistoryCompleted.
                RaiseEvent ClientCallHistoryCompleted(Me, New ClientCallHistoryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' ClientID comes before AppCode and IEMI, unlike ClientCallHistory.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/ClientDetail", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ClientDetail(ByVal ClientID As String, ByVal AppCode As String, ByVal IEMI As String) As String
            ' Three strings, ClientID first. The same ClientID is a Double in ComplainReg, so it
            ' must be converted before it is passed there.
            Dim results() As Object = Me.Invoke("ClientDetail", New Object() {ClientID, AppCode, IEMI})
            ' Returns the reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub ClientDetailAsync(ByVal ClientID As String, ByVal AppCode As String, ByVal IEMI As String)
            ' Forwards with Nothing as the state.
            Me.ClientDetailAsync(ClientID, AppCode, IEMI, Nothing)
        End Sub

        Public Overloads Sub ClientDetailAsync(ByVal ClientID As String, ByVal AppCode As String, ByVal IEMI As String, ByVal userState As Object)
            If (Me.ClientDetailOperationCompleted Is Nothing) Then
                ' Created on the first ClientDetailAsync call.
                Me.ClientDetailOperationCompleted = AddressOf Me.OnClientDetailOperationCompleted
            End If
            ' The order matches the blocking ClientDetail.
            Me.InvokeAsync("ClientDetail", New Object() {ClientID, AppCode, IEMI}, Me.ClientDetailOperationCompleted, userState)
        End Sub

        Private Sub OnClientDetailOperationCompleted(ByVal arg As Object)
            ' No handler, no event, and nothing is reported.
            If (Not (Me.ClientDetailCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises ClientDetailCompleted with the raw outcome.
                RaiseEvent ClientDetailCompleted(Me, New ClientDetailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Three strings. RetStat2 and RetStat3 extend this list with company and year, inserted
        ''' before Tempcode.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/MDAiTAX_RetStat", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function MDAiTAX_RetStat(ByVal CC As String, ByVal CustID As String, ByVal Tempcode As String) As String
            ' Three strings: CC, CustID and Tempcode, which stays last in all three RetStat
            ' variants.
            Dim results() As Object = Me.Invoke("MDAiTAX_RetStat", New Object() {CC, CustID, Tempcode})
            ' Returns the service's reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub MDAiTAX_RetStatAsync(ByVal CC As String, ByVal CustID As String, ByVal Tempcode As String)
            ' Forwards with Nothing as the state.
            Me.MDAiTAX_RetStatAsync(CC, CustID, Tempcode, Nothing)
        End Sub

        Public Overloads Sub MDAiTAX_RetStatAsync(ByVal CC As String, ByVal CustID As String, ByVal Tempcode As String, ByVal userState As Object)
            If (Me.MDAiTAX_RetStatOperationCompleted Is Nothing) Then
                ' Created once per instance.
                Me.MDAiTAX_RetStatOperationCompleted = AddressOf Me.OnMDAiTAX_RetStatOperationCompleted
            End If
            ' Same order as the blocking MDAiTAX_RetStat.
            Me.InvokeAsync("MDAiTAX_RetStat", New Object() {CC, CustID, Tempcode}, Me.MDAiTAX_RetStatOperationCompleted, userState)
        End Sub

        Private Sub OnMDAiTAX_RetStatOperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.MDAiTAX_RetStatCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises MDAiTAX_RetStatCompleted.
                RaiseEvent MDAiTAX_RetStatCompleted(Me, New MDAiTAX_RetStatCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' TempCompany sits between CustID and Tempcode.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/MDAiTAX_RetStat2", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function MDAiTAX_RetStat2(ByVal CC As String, ByVal CustID As String, ByVal TempCompany As String, ByVal Tempcode As String) As String
            ' Four strings. For example, calling MDAiTAX_RetStat2 with the three RetStat values
            ' plus a company means inserting TempCompany third and moving Tempcode to fourth.
            Dim results() As Object = Me.Invoke("MDAiTAX_RetStat2", New Object() {CC, CustID, TempCompany, Tempcode})
            ' Returns the reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub MDAiTAX_RetStat2Async(ByVal CC As String, ByVal CustID As String, ByVal TempCompany As String, ByVal Tempcode As String)
            ' Forwards with Nothing as the state.
            Me.MDAiTAX_RetStat2Async(CC, CustID, TempCompany, Tempcode, Nothing)
        End Sub

        Public Overloads Sub MDAiTAX_RetStat2Async(ByVal CC As String, ByVal CustID As String, ByVal TempCompany As String, ByVal Tempcode As String, ByVal userState As Object)
            If (Me.MDAiTAX_RetStat2OperationCompleted Is Nothing) Then
                ' Created on first use.
                Me.MDAiTAX_RetStat2OperationCompleted = AddressOf Me.OnMDAiTAX_RetStat2OperationCompleted
            End If
            ' Four values in the same order as the blocking call.
            Me.InvokeAsync("MDAiTAX_RetStat2", New Object() {CC, CustID, TempCompany, Tempcode}, Me.MDAiTAX_RetStat2OperationCompleted, userState)
        End Sub

        Private Sub OnMDAiTAX_RetStat2OperationCompleted(ByVal arg As Object)
            ' Read at completion time.
            If (Not (Me.MDAiTAX_RetStat2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises MDAiTAX_RetStat2Completed only.
                RaiseEvent MDAiTAX_RetStat2Completed(Me, New MDAiTAX_RetStat2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' TempYear is a String and goes between TempCompany and Tempcode.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/MDAiTAX_RetStat3", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function MDAiTAX_RetStat3(ByVal CC As String, ByVal CustID As String, ByVal TempCompany As String, ByVal TempYear As String, ByVal Tempcode As String) As String
            ' Five strings, with TempYear fourth. A year passed as a number must be turned into
            ' text first.
            Dim results() As Object = Me.Invoke("MDAiTAX_RetStat3", New Object() {CC, CustID, TempCompany, TempYear, Tempcode})
            ' Returns the reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub MDAiTAX_RetStat3Async(ByVal CC As String, ByVal CustID As String, ByVal TempCompany As String, ByVal TempYear As String, ByVal Tempcode As String)
            ' Forwards with Nothing as the state.
            Me.MDAiTAX_RetStat3Async(CC, CustID, TempCompany, TempYear, Tempcode, Nothing)
        End Sub

        Public Overloads Sub MDAiTAX_RetStat3Async(ByVal CC As String, ByVal CustID As String, ByVal TempCompany As String, ByVal TempYear As String, ByVal Tempcode As String, ByVal userState As Object)
            If (Me.MDAiTAX_RetStat3OperationCompleted Is Nothing) Then
                ' Created once for this instance.
                Me.MDAiTAX_RetStat3OperationCompleted = AddressOf Me.OnMDAiTAX_RetStat3OperationCompleted
            End If
            ' Order CC, CustID, TempCompany, TempYear, Tempcode, the same as the blocking call.
            Me.InvokeAsync("MDAiTAX_RetStat3", New Object() {CC, CustID, TempCompany, TempYear, Tempcode}, Me.MDAiTAX_RetStat3OperationCompleted, userState)
        End Sub

        Private Sub OnMDAiTAX_RetStat3OperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.MDAiTAX_RetStat3CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises MDAiTAX_RetStat3Completed.
                RaiseEvent MDAiTAX_RetStat3Completed(Me, New MDAiTAX_RetStat3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Credentials go as plain string elements, in the order client, user, password, SCODE.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/SMS_Login_1", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function SMS_Login_1(ByVal TempClient As String, ByVal TempUserID As String, ByVal TempUserPass As String, ByVal SCODE As String) As String
            ' The proxy keeps nothing from this call. Any value it returns must be passed back
            ' explicitly in later calls, and cookies are dropped unless a CookieContainer is set
            ' on the base class.
            Dim results() As Object = Me.Invoke("SMS_Login_1", New Object() {TempClient, TempUserID, TempUserPass, SCODE})
            ' Returns the service's reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub SMS_Login_1Async(ByVal TempClient As String, ByVal TempUserID As String, ByVal TempUserPass As String, ByVal SCODE As String)
            ' Forwards with Nothing as the state.
            Me.SMS_Login_1Async(TempClient, TempUserID, TempUserPass, SCODE, Nothing)
        End Sub

        Public Overloads Sub SMS_Login_1Async(ByVal TempClient As String, ByVal TempUserID As String, ByVal TempUserPass As String, ByVal SCODE As String, ByVal userState As Object)
            If (Me.SMS_Login_1OperationCompleted Is Nothing) Then
                ' Created on the first SMS_Login_1Async call.
                Me.SMS_Login_1OperationCompleted = AddressOf Me.OnSMS_Login_1OperationCompleted
            End If
            ' The order client, user, password, SCODE matches the blocking call.
            Me.InvokeAsync("SMS_Login_1", New Object() {TempClient, TempUserID, TempUserPass, SCODE}, Me.SMS_Login_1OperationCompleted, userState)
        End Sub

        Private Sub OnSMS_Login_1OperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.SMS_Login_1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises SMS_Login_1Completed with the raw outcome.
                RaiseEvent SMS_Login_1Completed(Me, New SMS_Login_1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' TempMobile is a String here, unlike GenSMS1's Double. The result is a Boolean, so only
        ''' success or failure comes back.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/SMS_SendSingle_3", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function SMS_SendSingle_3(ByVal TempMID As String, ByVal TempMobile As String, ByVal TempMess As String, ByVal TempTime As String, ByVal SCode As String) As Boolean
            ' Five strings: TempMID, TempMobile, TempMess, TempTime, SCode. The element name here
            ' is SCode, mixed case, while the other SMS operations send SCODE.
            Dim results() As Object = Me.Invoke("SMS_SendSingle_3", New Object() {TempMID, TempMobile, TempMess, TempTime, SCode})
            ' CType to Boolean gives the service's flag. A fault never reaches this line, because
            ' Invoke throws first.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Forwards with Nothing as the state.
        ''' </summary>
        Public Overloads Sub SMS_SendSingle_3Async(ByVal TempMID As String, ByVal TempMobile As String, ByVal TempMess As String, ByVal TempTime As String, ByVal SCode As String)
            ' For example, a pending stateless SMS_Login_1Async makes this call throw
            ' ArgumentException.
            Me.SMS_SendSingle_3Async(TempMID, TempMobile, TempMess, TempTime, SCode, Nothing)
        End Sub

        Public Overloads Sub SMS_SendSingle_3Async(ByVal TempMID As String, ByVal TempMobile As String, ByVal TempMess As String, ByVal TempTime As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.SMS_SendSingle_3OperationCompleted Is Nothing) Then
                ' Created once and reused.
                Me.SMS_SendSingle_3OperationCompleted = AddressOf Me.OnSMS_SendSingle_3OperationCompleted
            End If
            ' Same five values in the same order as the blocking SMS_SendSingle_3.
            Me.InvokeAsync("SMS_SendSingle_3", New Object() {TempMID, TempMobile, TempMess, TempTime, SCode}, Me.SMS_SendSingle_3OperationCompleted, userState)
        End Sub

        Private Sub OnSMS_SendSingle_3OperationCompleted(ByVal arg As Object)
            ' The Boolean outcome is lost when no handler is attached.
            If (Not (Me.SMS_SendSingle_3CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' For a successful call, Results holds the Boolean reply at index 0.
                RaiseEvent SMS_SendSingle_3Completed(Me, New SMS_SendSingle_3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Two strings: client, then SCODE.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/SMS_Group_4", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function SMS_Group_4(ByVal TempClient As String, ByVal SCODE As String) As String
            ' Two strings, TempClient then SCODE.
            Dim results() As Object = Me.Invoke("SMS_Group_4", New Object() {TempClient, SCODE})
            ' Returns the reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub SMS_Group_4Async(ByVal TempClient As String, ByVal SCODE As String)
            ' Forwards with Nothing as the state.
            Me.SMS_Group_4Async(TempClient, SCODE, Nothing)
        End Sub

        Public Overloads Sub SMS_Group_4Async(ByVal TempClient As String, ByVal SCODE As String, ByVal userState As Object)
            If (Me.SMS_Group_4OperationCompleted Is Nothing) Then
                ' Created on first use.
                Me.SMS_Group_4OperationCompleted = AddressOf Me.OnSMS_Group_4OperationCompleted
            End If
            ' Same order as the blocking SMS_Group_4.
            Me.InvokeAsync("SMS_Group_4", New Object() {TempClient, SCODE}, Me.SMS_Group_4OperationCompleted, userState)
        End Sub

        Private Sub OnSMS_Group_4OperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.SMS_Group_4CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises SMS_Group_4Completed.
                RaiseEvent SMS_Group_4Completed(Me, New SMS_Group_4CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The first parameter is lowercase tempClient, and that exact casing is the element name
        ''' sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/SMS_GroupSMS_5", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function SMS_GroupSMS_5(ByVal tempClient As String, ByVal TempMID As String, ByVal TempGroupID As String, ByVal TempMess As String, ByVal TempTime As String, ByVal SCODE As String) As String
            ' Six strings. TempMess is escaped by the serializer, so characters such as < and & in
            ' the text travel safely inside the element.
            Dim results() As Object = Me.Invoke("SMS_GroupSMS_5", New Object() {tempClient, TempMID, TempGroupID, TempMess, TempTime, SCODE})
            ' Returns the service's reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub SMS_GroupSMS_5Async(ByVal tempClient As String, ByVal TempMID As String, ByVal TempGroupID As String, ByVal TempMess As String, ByVal TempTime As String, ByVal SCODE As String)
            ' Forwards with Nothing as the state.
            Me.SMS_GroupSMS_5Async(tempClient, TempMID, TempGroupID, TempMess, TempTime, SCODE, Nothing)
        End Sub

        Public Overloads Sub SMS_GroupSMS_5Async(ByVal tempClient As String, ByVal TempMID As String, ByVal TempGroupID As String, ByVal TempMess As String, ByVal TempTime As String, ByVal SCODE As String, ByVal userState As Object)
            If (Me.SMS_GroupSMS_5OperationCompleted Is Nothing) Then
                ' Created once per instance.
                Me.SMS_GroupSMS_5OperationCompleted = AddressOf Me.OnSMS_GroupSMS_5OperationCompleted
            End If
            ' The order must match the blocking call, with tempClient first and SCODE last.
            Me.InvokeAsync("SMS_GroupSMS_5", New Object() {tempClient, TempMID, TempGroupID, TempMess, TempTime, SCODE}, Me.SMS_GroupSMS_5OperationCompleted, userState)
        End Sub

        Private Sub OnSMS_GroupSMS_5OperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.SMS_GroupSMS_5CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises SMS_GroupSMS_5Completed.
                RaiseEvent SMS_GroupSMS_5Completed(Me, New SMS_GroupSMS_5CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The element name is TempMid, in this casing, not TempMID as in the send operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/SMS_Balance_2", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function SMS_Balance_2(ByVal TempMid As String, ByVal SCODE As String) As String
            ' Two strings, TempMid then SCODE.
            Dim results() As Object = Me.Invoke("SMS_Balance_2", New Object() {TempMid, SCODE})
            ' Returns the reply string; Nothing when the response carries no return element.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub SMS_Balance_2Async(ByVal TempMid As String, ByVal SCODE As String)
            ' Forwards with Nothing as the state.
            Me.SMS_Balance_2Async(TempMid, SCODE, Nothing)
        End Sub

        Public Overloads Sub SMS_Balance_2Async(ByVal TempMid As String, ByVal SCODE As String, ByVal userState As Object)
            If (Me.SMS_Balance_2OperationCompleted Is Nothing) Then
                ' Created on the first SMS_Balance_2Async call.
                Me.SMS_Balance_2OperationCompleted = AddressOf Me.OnSMS_Balance_2OperationCompleted
            End If
            ' Same order as the blocking SMS_Balance_2.
            Me.InvokeAsync("SMS_Balance_2", New Object() {TempMid, SCODE}, Me.SMS_Balance_2OperationCompleted, userState)
        End Sub

        Private Sub OnSMS_Balance_2OperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.SMS_Balance_2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises SMS_Balance_2Completed.
                RaiseEvent SMS_Balance_2Completed(Me, New SMS_Balance_2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' ClientID is a Double here, though it is a String in ClientDetail. Whole-number ids above
        ''' 2^53 lose precision.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.textgateway.example/ComplainReg", RequestNamespace:="http://www.textgateway.example/", ResponseNamespace:="http://www.textgateway.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function ComplainReg(ByVal ClientID As Double, ByVal Remar As String, ByVal PKG As String) As String
            ' ClientID goes first as a Double in invariant format. For example, 1234 is sent as
            ' 1234, with no decimal part.
            Dim results() As Object = Me.Invoke("ComplainReg", New Object() {ClientID, Remar, PKG})
            ' Returns the service's reply string.
            Return CType(results(0), String)
        End Function

        Public Overloads Sub ComplainRegAsync(ByVal ClientID As Double, ByVal Remar As String, ByVal PKG As String)
            ' Forwards with Nothing as the state.
            Me.ComplainRegAsync(ClientID, Remar, PKG, Nothing)
        End Sub

        Public Overloads Sub ComplainRegAsync(ByVal ClientID As Double, ByVal Remar As String, ByVal PKG As String, ByVal userState As Object)
            If (Me.ComplainRegOperationCompleted Is Nothing) Then
                ' Created on first use and kept.
                Me.ComplainRegOperationCompleted = AddressOf Me.OnComplainRegOperationCompleted
            End If
            ' This array and the blocking ComplainReg call must pass the same three values in the
            ' same order.
            Me.InvokeAsync("ComplainReg", New Object() {ClientID, Remar, PKG}, Me.ComplainRegOperationCompleted, userState)
        End Sub

        Private Sub OnComplainRegOperationCompleted(ByVal arg As Object)
            ' The outcome is dropped when no handler is attached.
            If (Not (Me.ComplainRegCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises ComplainRegCompleted, the last of the forty-two completion events.
                RaiseEvent ComplainRegCompleted(Me, New ComplainRegCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Cancels the pending asynchronous call started with this exact userState object. That
        ''' operation's completed event then reports Cancelled as True. Calls started without a
        ''' userState are matched by Nothing.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Passes the state straight to the base class. A state that matches no pending call
            ' does nothing.
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Returns True only for an absolute URI whose host is the name localhost, in any letter
        ''' case, on port 1024 or higher. For example, localhost port 8080 gives True. Localhost
        ''' with no port gives False, because it uses port 80. A loopback IP address with port 8080
        ''' gives False, because only the host name is compared.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' An absent address counts as not local. Returning here keeps Nothing out of the Uri
            ' constructor, which throws on it.
            If ((url Is Nothing) _
                        OrElse (url Is String.Empty)) Then
                ' Both Nothing and the String.Empty reference end here. The constructor's first
                ' Url assignment reaches this branch with the base class's empty address.
                Return False
            End If
            ' A relative or malformed address throws UriFormatException here. The exception
            ' propagates out of the constructor or the Url setter that called this.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' When the address names no port, Port is the scheme default: 80 for http, 443 for
            ' https. Both fall below the 1024 threshold.
            If ((wsUri.Port >= 1024) _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' Reached for addresses such as localhost port 8080 or LOCALHOST port 1024; the
                ' path and query play no part.
                Return True
            End If
            ' Every other absolute address ends here, including localhost on port 1023 or lower
            ' and any other host name on any port.
            Return False
        End Function
    End Class

End Namespace
