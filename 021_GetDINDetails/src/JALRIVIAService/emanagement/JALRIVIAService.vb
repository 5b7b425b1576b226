' Wraps a remote SOAP service as one client class built on SoapHttpClientProtocol, with fifty
' operations that all follow the same three-part shape. For each operation, a blocking function
' packs its arguments into an object array in declared order and passes that array, with the
' operation's name, to Invoke. It then casts element 0 of the reply to String, or to a byte array
' for five of the operations. The async overloads cache one callback delegate per operation on
' first use and start InvokeAsync with it. That callback repackages the base class's completion
' data into a typed args object and raises the operation's Completed event, so handlers must be
' attached before a call is started. The constructor takes the endpoint from application settings
' and, together with the shadowed Url and UseDefaultCredentials properties, shares one flag that
' decides whether Windows default credentials follow later endpoint changes.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace JALRIVIAService.emanagement

    ''' <summary>
    ''' Client proxy for the remote service. Each operation has a blocking function, two async
    ''' overloads, a private completion callback and a public Completed event. SOAP faults and
    ''' transport errors surface as exceptions from the blocking call, or through the Error of the
    ''' event args for the async call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="JALRIVIAServiceSoap", [Namespace]:="lanlefen.in")>  _
    Public Class JALRIVIAService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' One callback per operation. It stays Nothing until that operation is first started
        ''' asynchronously, and is then reused for every later call of the same operation.
        ''' </summary>
        Private DownCSIFileOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached async callback for JALRIVIAGet26ASView. The blocking function never reads it, so
        ''' in code that only makes blocking calls, this field and all the fields like it stay
        ''' Nothing for the life of the instance.
        ''' </summary>
        Private JALRIVIAGet26ASViewOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetITRVOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Each _New operation has its own field rather than sharing one with the operation of the
        ''' same base name. A finished JALRIVIAGetITRV call can therefore never raise the _New
        ''' event, and the reverse holds too.
        ''' </summary>
        Private JALRIVIAGetITRV_NewOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetACKOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetACK_NewOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetITRVReceiptOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetITRVReceipt_NewOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetITRVShowReceiptOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetITRVShowReceipt_NewOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetRefundStatusOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Every field here is written only by its own async overload and read only by that
        ''' overload's InvokeAsync call. No other member of the class touches these fields.
        ''' </summary>
        Private JALRIVIAGetReturnsOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetCAListOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetCAClientListOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIADisEngageCAOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetITaxProfileOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetCompanyMasterDataOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetDirectorMasterDataOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetCINMasterDataWithOutCaptchaOperationCompleted As System.Threading.SendOrPostCallback

        Private GetCINOperationCompleted As System.Threading.SendOrPostCallback

        Private GetStockSearchOperationCompleted As System.Threading.SendOrPostCallback

        Private GetLMEDataOperationCompleted As System.Threading.SendOrPostCallback

        Private GetLMEDataNewOperationCompleted As System.Threading.SendOrPostCallback

        Private GetMCXDataOperationCompleted As System.Threading.SendOrPostCallback

        Private GetWMsgKeyDataOperationCompleted As System.Threading.SendOrPostCallback

        Private CPE_DetailsOperationCompleted As System.Threading.SendOrPostCallback

        Private Get_App_PlayStore_VersionOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Like every callback field here, this one is filled on the first call to its async
        ''' overload. The upload's byte array has no effect on the callback, which only carries the
        ''' completion notice back.
        ''' </summary>
        Private Upload_Video_withOperationCompleted As System.Threading.SendOrPostCallback

        Private MDAMControlOperationCompleted As System.Threading.SendOrPostCallback

        Private GetExchangeRatesOperationCompleted As System.Threading.SendOrPostCallback

        Private GetGpsLoc_DistOperationCompleted As System.Threading.SendOrPostCallback

        Private SendEMailOperationCompleted As System.Threading.SendOrPostCallback

        Private SendBulkEMailOperationCompleted As System.Threading.SendOrPostCallback

        Private GetJALRIVIAElectOperationCompleted As System.Threading.SendOrPostCallback

        Private GetJALRIVIAElectDOBListOperationCompleted As System.Threading.SendOrPostCallback

        Private GetJALRIVIAElectSearchOperationCompleted As System.Threading.SendOrPostCallback

        Private GetChatoriumOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' The 32-argument EmgmtReminder uses the same kind of single cached callback as the
        ''' one-argument operations. The callback's shape does not depend on how many values are
        ''' sent.
        ''' </summary>
        Private EmgmtReminderOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetZALVERIXForm_PdfOperationCompleted As System.Threading.SendOrPostCallback

        Private Club_Caldemex_GetImgOperationCompleted As System.Threading.SendOrPostCallback

        Private Club_Caldemex_SyncOperationCompleted As System.Threading.SendOrPostCallback

        Private Club_Caldemex_Booking_SyncOperationCompleted As System.Threading.SendOrPostCallback

        Private Club_Caldemex_SetImgOperationCompleted As System.Threading.SendOrPostCallback

        Private Club_Test_GetImgOperationCompleted As System.Threading.SendOrPostCallback

        Private Club_Test_SetImgOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIA_ORDER_GetImgOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIA_ORDER_SetImgOperationCompleted As System.Threading.SendOrPostCallback

        Private TANBasedViewChallanOperationCompleted As System.Threading.SendOrPostCallback

        Private JALRIVIAGetRRNReceiptOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Last of the per-operation callback fields. Adding an operation means adding a field
        ''' here, an event, the blocking function, both async overloads and the completion method,
        ''' all keyed by the same name string.
        ''' </summary>
        Private JALRIVIAGetZALVERIX_XMLOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Remembers whether UseDefaultCredentials was chosen by the caller. When it is False, the
        ''' Url setter may switch default credentials off again on its own. When it is True, the
        ''' caller's choice is never overridden.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' The endpoint comes from application settings, so a config change moves every instance
        ''' without a rebuild. A malformed setting throws from this constructor, because the
        ''' local-host test parses the URL.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs before anything else here, so the protocol's defaults
            ' exist when the shadowed Url setter below first reads MyBase.Url.
            MyBase.New
            ' Assigning through Me.Url runs the shadowed setter. At this point MyBase.Url is still
            ' unset, so that setter's local-host test on the old URL is False and credentials are
            ' left alone.
            Me.Url = My.MySettings.Default.GetDINDetails_MDAService_emanagement_MDAService
            ' A service on localhost at port 1024 or above gets the current Windows credentials
            ' sent automatically. Any other endpoint starts without them.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed property, whose setter marks the choice as
                ' explicit.
                Me.UseDefaultCredentials = true
                ' This must run after the assignment above, because that setter has just set the
                ' flag to True. Resetting it records the credentials as automatic, so a later move
                ' to a remote URL can drop them.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a remote endpoint the current credential setting is treated as the caller's
                ' own. Later Url changes therefore never alter it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        ''' <summary>
        ''' Shadows hides the base member only for references typed as this class. Code that sets
        ''' Url through a SoapHttpClientProtocol reference skips the credential handling below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Nothing is cached in this class, so the getter always reflects the base value.
                ' That includes changes made through a base-typed reference that bypassed the
                ' setter below.
                Return MyBase.Url
            End Get
            Set
                ' Worked trace: the constructor saw a localhost URL on port 8080, so credentials
                ' are on and the flag is False. Assigning a URL for another host then passes all
                ' three tests and switches credentials off. Assigning a second remote URL later
                ' fails the first test, so nothing changes. Moving back to localhost does not
                ' switch credentials on again, because only the constructor ever does that.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes the base property directly so the explicit flag stays False.
                    ' Going through Me.UseDefaultCredentials would lock the setting.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new URL takes effect only for calls started after this point.
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows the base property so every caller assignment is recorded as explicit.
        ''' Assignments made through a base-typed reference are not recorded.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' The value read here may have been set last by the Url setter rather than by a
                ' caller. The getter cannot tell which.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Assigning False also counts as an explicit choice. After that, even a move from
                ' localhost to a remote URL leaves the setting untouched, because the Url setter
                ' acts only while the flag is False.
                MyBase.UseDefaultCredentials = value
                ' Once True, this flag is never cleared here, so the Url setter will not change
                ' credentials again for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' VB backs each event with a hidden field named after the event plus "Event". The
        ''' On...OperationCompleted methods test that field for Nothing.
        ''' </summary>
        Public Event DownCSIFileCompleted As DownCSIFileCompletedEventHandler

        ''' <summary>
        ''' Raised only for async calls. Calling JALRIVIAGet26ASView directly returns its bytes and
        ''' raises nothing.
        ''' </summary>
        Public Event JALRIVIAGet26ASViewCompleted As JALRIVIAGet26ASViewCompletedEventHandler

        Public Event JALRIVIAGetITRVCompleted As JALRIVIAGetITRVCompletedEventHandler

        ''' <summary>
        ''' A separate event from JALRIVIAGetITRVCompleted. A caller must subscribe to the event of
        ''' each operation it starts asynchronously, because no shared completion event exists.
        ''' </summary>
        Public Event JALRIVIAGetITRV_NewCompleted As JALRIVIAGetITRV_NewCompletedEventHandler

        Public Event JALRIVIAGetACKCompleted As JALRIVIAGetACKCompletedEventHandler

        Public Event JALRIVIAGetACK_NewCompleted As JALRIVIAGetACK_NewCompletedEventHandler

        Public Event JALRIVIAGetITRVReceiptCompleted As JALRIVIAGetITRVReceiptCompletedEventHandler

        Public Event JALRIVIAGetITRVReceipt_NewCompleted As JALRIVIAGetITRVReceipt_NewCompletedEventHandler

        Public Event JALRIVIAGetITRVShowReceiptCompleted As JALRIVIAGetITRVShowReceiptCompletedEventHandler

        Public Event JALRIVIAGetITRVShowReceipt_NewCompleted As JALRIVIAGetITRVShowReceipt_NewCompletedEventHandler

        Public Event JALRIVIAGetRefundStatusCompleted As JALRIVIAGetRefundStatusCompletedEventHandler

        ''' <summary>
        ''' One event per operation lets several different operations be outstanding at once on one
        ''' proxy, each reporting to its own handlers.
        ''' </summary>
        Public Event JALRIVIAGetReturnsCompleted As JALRIVIAGetReturnsCompletedEventHandler

        Public Event JALRIVIAGetCAListCompleted As JALRIVIAGetCAListCompletedEventHandler

        Public Event JALRIVIAGetCAClientListCompleted As JALRIVIAGetCAClientListCompletedEventHandler

        Public Event JALRIVIADisEngageCACompleted As JALRIVIADisEngageCACompletedEventHandler

        Public Event JALRIVIAGetITaxProfileCompleted As JALRIVIAGetITaxProfileCompletedEventHandler

        Public Event JALRIVIAGetCompanyMasterDataCompleted As JALRIVIAGetCompanyMasterDataCompletedEventHandler

        Public Event JALRIVIAGetDirectorMasterDataCompleted As JALRIVIAGetDirectorMasterDataCompletedEventHandler

        ''' <summary>
        ''' Fires for async JALRIVIAGetCINMasterDataWithOutCaptcha calls only. Its args carry the
        ''' VType-dependent reply text unchanged.
        ''' </summary>
        Public Event JALRIVIAGetCINMasterDataWithOutCaptchaCompleted As JALRIVIAGetCINMasterDataWithOutCaptchaCompletedEventHandler

        Public Event GetCINCompleted As GetCINCompletedEventHandler

        Public Event GetStockSearchCompleted As GetStockSearchCompletedEventHandler

        Public Event GetLMEDataCompleted As GetLMEDataCompletedEventHandler

        Public Event GetLMEDataNewCompleted As GetLMEDataNewCompletedEventHandler

        Public Event GetMCXDataCompleted As GetMCXDataCompletedEventHandler

        Public Event GetWMsgKeyDataCompleted As GetWMsgKeyDataCompletedEventHandler

        Public Event CPE_DetailsCompleted As CPE_DetailsCompletedEventHandler

        Public Event Get_App_PlayStore_VersionCompleted As Get_App_PlayStore_VersionCompletedEventHandler

        ''' <summary>
        ''' Fires once the whole request has been sent and the reply parsed. This class offers no
        ''' progress reporting for the upload.
        ''' </summary>
        Public Event Upload_Video_withCompleted As Upload_Video_withCompletedEventHandler

        Public Event MDAMControlCompleted As MDAMControlCompletedEventHandler

        Public Event GetExchangeRatesCompleted As GetExchangeRatesCompletedEventHandler

        Public Event GetGpsLoc_DistCompleted As GetGpsLoc_DistCompletedEventHandler

        ''' <summary>
        ''' SendEMail and SendBulkEMail each raise their own event, so a handler for one never sees
        ''' completions of the other.
        ''' </summary>
        Public Event SendEMailCompleted As SendEMailCompletedEventHandler

        Public Event SendBulkEMailCompleted As SendBulkEMailCompletedEventHandler

        Public Event GetJALRIVIAElectCompleted As GetJALRIVIAElectCompletedEventHandler

        Public Event GetJALRIVIAElectDOBListCompleted As GetJALRIVIAElectDOBListCompletedEventHandler

        Public Event GetJALRIVIAElectSearchCompleted As GetJALRIVIAElectSearchCompletedEventHandler

        Public Event GetChatoriumCompleted As GetChatoriumCompletedEventHandler

        ''' <summary>
        ''' Raised for async EmgmtReminder calls only. The handler receives the reply string, not
        ''' any of the 32 values that were sent.
        ''' </summary>
        Public Event EmgmtReminderCompleted As EmgmtReminderCompletedEventHandler

        Public Event JALRIVIAGetZALVERIXForm_PdfCompleted As JALRIVIAGetZALVERIXForm_PdfCompletedEventHandler

        Public Event Club_Caldemex_GetImgCompleted As Club_Caldemex_GetImgCompletedEventHandler

        Public Event Club_Caldemex_SyncCompleted As Club_Caldemex_SyncCompletedEventHandler

        Public Event Club_Caldemex_Booking_SyncCompleted As Club_Caldemex_Booking_SyncCompletedEventHandler

        Public Event Club_Caldemex_SetImgCompleted As Club_Caldemex_SetImgCompletedEventHandler

        Public Event Club_Test_GetImgCompleted As Club_Test_GetImgCompletedEventHandler

        Public Event Club_Test_SetImgCompleted As Club_Test_SetImgCompletedEventHandler

        Public Event JALRIVIA_ORDER_GetImgCompleted As JALRIVIA_ORDER_GetImgCompletedEventHandler

        Public Event JALRIVIA_ORDER_SetImgCompleted As JALRIVIA_ORDER_SetImgCompletedEventHandler

        Public Event TANBasedViewChallanCompleted As TANBasedViewChallanCompletedEventHandler

        Public Event JALRIVIAGetRRNReceiptCompleted As JALRIVIAGetRRNReceiptCompletedEventHandler

        ''' <summary>
        ''' Last of the per-operation events. Each one is raised from exactly one private completion
        ''' method further down.
        ''' </summary>
        Public Event JALRIVIAGetZALVERIX_XMLCompleted As JALRIVIAGetZALVERIX_XMLCompletedEventHandler

        ''' <summary>
        ''' Blocking call. The first argument of Invoke must equal this method's name, because the
        ''' base class finds the method and its parameter list by that name. Renaming the method
        ''' without changing the string breaks the call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/DownCSIFile", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownCSIFile(ByVal Tan As String, ByVal Fdate As String, ByVal Tdate As String) As String
            ' The object array must list the arguments in the declared parameter order. The
            ' wrapped document style serializes them by position into elements named after the
            ' parameters.
            Dim results() As Object = Me.Invoke("DownCSIFile", New Object() {Tan, Fdate, Tdate})
            ' The response holds a single return part at index 0. An absent return value casts to
            ' Nothing rather than raising an error, so callers must allow for a Nothing string.
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Starts the call with no user state. The result is reported only through
        ''' DownCSIFileCompleted.
        ''' </summary>
        Public Overloads Sub DownCSIFileAsync(ByVal Tan As String, ByVal Fdate As String, ByVal Tdate As String)
            ' Passing Nothing makes UserState Nothing in the Completed args. A handler then cannot
            ' tell two such calls apart by state, so use the four-argument overload when several
            ' DownCSIFile calls may overlap.
            Me.DownCSIFileAsync(Tan, Fdate, Tdate, Nothing)
        End Sub

        ''' <summary>
        ''' userState is handed back in the event args and is also the key CancelAsync uses. Give
        ''' each concurrent call its own state object if calls need to be told apart or cancelled
        ''' one at a time.
        ''' </summary>
        Public Overloads Sub DownCSIFileAsync(ByVal Tan As String, ByVal Fdate As String, ByVal Tdate As String, ByVal userState As Object)
            ' The delegate is built once and cached, so repeated async calls do not allocate a new
            ' callback each time.
            If (Me.DownCSIFileOperationCompleted Is Nothing) Then
                ' AddressOf binds to this instance, so the cached delegate refers to this proxy.
                ' The field is never reset to Nothing once assigned.
                Me.DownCSIFileOperationCompleted = AddressOf Me.OnDownCSIFileOperationCompleted
            End If
            ' Returns at once. The base class reports completion through the cached callback, on
            ' the synchronization context captured when the call was started. In a form started
            ' from the UI thread, that is the UI thread.
            Me.InvokeAsync("DownCSIFile", New Object() {Tan, Fdate, Tdate}, Me.DownCSIFileOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs when an async DownCSIFile finishes, fails or is cancelled.
        ''' </summary>
        Private Sub OnDownCSIFileOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the result and any error are discarded silently. Subscribe
            ' before starting the async call.
            If (Not (Me.DownCSIFileCompletedEvent) Is Nothing) Then
                ' The base class always passes InvokeCompletedEventArgs here, so this cast does
                ' not fail for callbacks it raises.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are forwarded unchanged, so a failed
                ' call reaches the handler as an Error rather than a thrown exception.
                RaiseEvent DownCSIFileCompleted(Me, New DownCSIFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The return value arrives as base64 text and is decoded to bytes. The body is about 4/3
        ''' of the binary size: a 3,000,000-byte document travels as 4,000,000 characters.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGet26ASView", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGet26ASView(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Five strings go out in the order userId, Pwd, DOB, assYear, SCode, matching the
            ' declared parameters. The ITRV, ITRV_New, ACK and ACK_New operations reuse the same
            ' five-slot layout.
            Dim results() As Object = Me.Invoke("JALRIVIAGet26ASView", New Object() {userId, Pwd, DOB, assYear, SCode})
            ' A missing or nil element casts to Nothing rather than an empty array. Check for
            ' Nothing before reading Length.
            Return CType(results(0),Byte())
        End Function

        ''' <summary>
        ''' Forwards with userState Nothing. The byte array then reaches the caller only through the
        ''' event args, because this Sub returns before the reply arrives.
        ''' </summary>
        Public Overloads Sub JALRIVIAGet26ASViewAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String)
            Me.JALRIVIAGet26ASViewAsync(userId, Pwd, DOB, assYear, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGet26ASViewAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String, ByVal userState As Object)
            ' The Nothing test makes delegate creation a one-time step per instance. If two
            ' threads start their first call together, both may assign, but both delegates point
            ' at the same method on the same object.
            If (Me.JALRIVIAGet26ASViewOperationCompleted Is Nothing) Then
                Me.JALRIVIAGet26ASViewOperationCompleted = AddressOf Me.OnJALRIVIAGet26ASViewOperationCompleted
            End If
            ' Strings are immutable, so reassigning the caller's variables after this line cannot
            ' change what is sent for this call.
            Me.InvokeAsync("JALRIVIAGet26ASView", New Object() {userId, Pwd, DOB, assYear, SCode}, Me.JALRIVIAGet26ASViewOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs on the context captured when InvokeAsync was called. The parameter is typed Object
        ''' only because SendOrPostCallback requires that signature.
        ''' </summary>
        Private Sub OnJALRIVIAGet26ASViewOperationCompleted(ByVal arg As Object)
            ' RaiseEvent itself does nothing when no handler is attached. This outer test mainly
            ' avoids building an args object that no one would receive.
            If (Not (Me.JALRIVIAGet26ASViewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole Results array is handed on uncast, and no conversion to Byte() happens
                ' in this method.
                RaiseEvent JALRIVIAGet26ASViewCompleted(Me, New JALRIVIAGet26ASViewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same parameter list and binary return as JALRIVIAGet26ASView. Only the operation name
        ''' sent to the service differs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetITRV", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetITRV(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The argument array is identical to JALRIVIAGet26ASView's. Only the first Invoke
            ' argument differs, and that string also selects which SoapDocumentMethod attribute
            ' supplies the action.
            Dim results() As Object = Me.Invoke("JALRIVIAGetITRV", New Object() {userId, Pwd, DOB, assYear, SCode})
            ' Reaching this line means Invoke returned without a fault. A Nothing result here is a
            ' valid reply, not an error.
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub JALRIVIAGetITRVAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String)
            ' Delegates to the full overload with no state. Overlapping ITRV calls started this
            ' way all report UserState as Nothing.
            Me.JALRIVIAGetITRVAsync(userId, Pwd, DOB, assYear, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetITRVAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetITRVOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetITRVOperationCompleted = AddressOf Me.OnJALRIVIAGetITRVOperationCompleted
            End If
            ' ITRV and 26ASView calls can be outstanding together on one proxy, because each uses
            ' its own callback field and raises its own event.
            Me.InvokeAsync("JALRIVIAGetITRV", New Object() {userId, Pwd, DOB, assYear, SCode}, Me.JALRIVIAGetITRVOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetITRVOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetITRVCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised with Me as sender, so a handler attached to several proxy instances can
                ' tell which one completed.
                RaiseEvent JALRIVIAGetITRVCompleted(Me, New JALRIVIAGetITRVCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The _New suffix is a separate service operation with its own action. It is not an
        ''' overload: the request names it explicitly and it has its own callback and event.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetITRV_New", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetITRV_New(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The action and the wrapper element come from the _New name, so the service routes
            ' this call to a different method even though the five arguments match
            ' JALRIVIAGetITRV.
            Dim results() As Object = Me.Invoke("JALRIVIAGetITRV_New", New Object() {userId, Pwd, DOB, assYear, SCode})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub JALRIVIAGetITRV_NewAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String)
            ' Same forwarding as the other no-state overloads. Only the operation name string
            ' further down differs from JALRIVIAGetITRVAsync.
            Me.JALRIVIAGetITRV_NewAsync(userId, Pwd, DOB, assYear, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetITRV_NewAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetITRV_NewOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetITRV_NewOperationCompleted = AddressOf Me.OnJALRIVIAGetITRV_NewOperationCompleted
            End If
            ' The string here must match both the blocking function's name and its Invoke string.
            ' A mismatch would make the base class look up the wrong method's metadata.
            Me.InvokeAsync("JALRIVIAGetITRV_New", New Object() {userId, Pwd, DOB, assYear, SCode}, Me.JALRIVIAGetITRV_NewOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetITRV_NewOperationCompleted(ByVal arg As Object)
            ' Subscribers of JALRIVIAGetITRVCompleted are not notified here. Only
            ' JALRIVIAGetITRV_NewCompleted handlers run.
            If (Not (Me.JALRIVIAGetITRV_NewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent JALRIVIAGetITRV_NewCompleted(Me, New JALRIVIAGetITRV_NewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same credentials and year parameters as JALRIVIAGetITRV, but the service returns text
        ''' rather than a base64 byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetACK", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetACK(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String) As String
            ' Same five-slot layout as JALRIVIAGetITRV: userId, Pwd, DOB, assYear, SCode at
            ' indexes 0 to 4.
            Dim results() As Object = Me.Invoke("JALRIVIAGetACK", New Object() {userId, Pwd, DOB, assYear, SCode})
            ' The returned text is passed through unparsed. Unlike the byte-returning operations
            ' that take the same arguments, no base64 decoding takes place.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetACKAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String)
            ' The no-state form suits callers that start at most one JALRIVIAGetACK at a time,
            ' since completions cannot be matched to calls by state.
            Me.JALRIVIAGetACKAsync(userId, Pwd, DOB, assYear, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetACKAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetACKOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetACKOperationCompleted = AddressOf Me.OnJALRIVIAGetACKOperationCompleted
            End If
            ' The same five strings that the blocking call would send, in the same order, are
            ' captured in a fresh array for this call.
            Me.InvokeAsync("JALRIVIAGetACK", New Object() {userId, Pwd, DOB, assYear, SCode}, Me.JALRIVIAGetACKOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetACKOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetACKCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply string, any fault and the Cancelled flag all reach the handler through
                ' the same args object.
                RaiseEvent JALRIVIAGetACKCompleted(Me, New JALRIVIAGetACKCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same five arguments and String result as JALRIVIAGetACK. Only the operation name in this
        ''' attribute and in the Invoke call sets it apart, and both must be changed together.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetACK_New", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetACK_New(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String) As String
            ' The slot order matches JALRIVIAGetACK, so switching between the two operations needs
            ' no change on the caller's side apart from the method name.
            Dim results() As Object = Me.Invoke("JALRIVIAGetACK_New", New Object() {userId, Pwd, DOB, assYear, SCode})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetACK_NewAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String)
            ' Forwards with no state, as the other short overloads do.
            Me.JALRIVIAGetACK_NewAsync(userId, Pwd, DOB, assYear, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetACK_NewAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal assYear As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetACK_NewOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetACK_NewOperationCompleted = AddressOf Me.OnJALRIVIAGetACK_NewOperationCompleted
            End If
            ' Uses its own cached callback, so ACK and ACK_New completions never cross over.
            Me.InvokeAsync("JALRIVIAGetACK_New", New Object() {userId, Pwd, DOB, assYear, SCode}, Me.JALRIVIAGetACK_NewOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetACK_NewOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetACK_NewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Only handlers of JALRIVIAGetACK_NewCompleted receive this result.
                RaiseEvent JALRIVIAGetACK_NewCompleted(Me, New JALRIVIAGetACK_NewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The fourth argument here is an acknowledgement number rather than an assessment year.
        ''' The positional order still has to match the service's parameter order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetITRVReceipt", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetITRVReceipt(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String) As String
            ' AckNo occupies slot 3, the slot that assYear holds in the ITRV and ACK operations.
            ' Wrapped serialization names the element AckNo, so the service reads it under that
            ' name.
            Dim results() As Object = Me.Invoke("JALRIVIAGetITRVReceipt", New Object() {userId, Pwd, DOB, AckNo, SCode})
            ' A String result, unlike the byte-array ITRV operations that share most of these
            ' arguments.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetITRVReceiptAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String)
            ' Delegates with userState Nothing. Use the five-argument overload with state when
            ' receipts for several acknowledgement numbers are fetched at once, so each reply can
            ' be matched to its AckNo.
            Me.JALRIVIAGetITRVReceiptAsync(userId, Pwd, DOB, AckNo, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetITRVReceiptAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetITRVReceiptOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetITRVReceiptOperationCompleted = AddressOf Me.OnJALRIVIAGetITRVReceiptOperationCompleted
            End If
            ' Each concurrent receipt request gets its own array here, so several AckNo values can
            ' be in flight on one proxy.
            Me.InvokeAsync("JALRIVIAGetITRVReceipt", New Object() {userId, Pwd, DOB, AckNo, SCode}, Me.JALRIVIAGetITRVReceiptOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetITRVReceiptOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetITRVReceiptCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler must read the state it passed in to know which AckNo this reply
                ' belongs to, because the args do not echo the request.
                RaiseEvent JALRIVIAGetITRVReceiptCompleted(Me, New JALRIVIAGetITRVReceiptCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Separate operation from JALRIVIAGetITRVReceipt with identical parameters. Calls are told
        ''' apart only by the operation name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetITRVReceipt_New", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetITRVReceipt_New(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String) As String
            ' Same five-slot array as JALRIVIAGetITRVReceipt. Only the name string routes it to
            ' the _New operation.
            Dim results() As Object = Me.Invoke("JALRIVIAGetITRVReceipt_New", New Object() {userId, Pwd, DOB, AckNo, SCode})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetITRVReceipt_NewAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String)
            ' Forwards with no state, like the other short overloads.
            Me.JALRIVIAGetITRVReceipt_NewAsync(userId, Pwd, DOB, AckNo, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetITRVReceipt_NewAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetITRVReceipt_NewOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetITRVReceipt_NewOperationCompleted = AddressOf Me.OnJALRIVIAGetITRVReceipt_NewOperationCompleted
            End If
            ' The callback field here belongs to the _New receipt only, so the plain receipt's
            ' event never fires for this call.
            Me.InvokeAsync("JALRIVIAGetITRVReceipt_New", New Object() {userId, Pwd, DOB, AckNo, SCode}, Me.JALRIVIAGetITRVReceipt_NewOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetITRVReceipt_NewOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetITRVReceipt_NewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are passed on in the same order as in
                ' every completion method of this class.
                RaiseEvent JALRIVIAGetITRVReceipt_NewCompleted(Me, New JALRIVIAGetITRVReceipt_NewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same argument shape as the receipt operations. The result is returned as text exactly as
        ''' the service sends it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetITRVShowReceipt", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetITRVShowReceipt(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String) As String
            ' Five strings in the order userId, Pwd, DOB, AckNo, SCode, the same as the receipt
            ' operations.
            Dim results() As Object = Me.Invoke("JALRIVIAGetITRVShowReceipt", New Object() {userId, Pwd, DOB, AckNo, SCode})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetITRVShowReceiptAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String)
            ' No-state forwarder. Completions of overlapping calls started this way cannot be told
            ' apart.
            Me.JALRIVIAGetITRVShowReceiptAsync(userId, Pwd, DOB, AckNo, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetITRVShowReceiptAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetITRVShowReceiptOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetITRVShowReceiptOperationCompleted = AddressOf Me.OnJALRIVIAGetITRVShowReceiptOperationCompleted
            End If
            ' Started without waiting. Any SOAP fault is delivered later as the Error of the
            ' completion args, not thrown here.
            Me.InvokeAsync("JALRIVIAGetITRVShowReceipt", New Object() {userId, Pwd, DOB, AckNo, SCode}, Me.JALRIVIAGetITRVShowReceiptOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetITRVShowReceiptOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetITRVShowReceiptCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only when at least one handler is attached at completion time. A handler
                ' attached after the reply has arrived sees nothing.
                RaiseEvent JALRIVIAGetITRVShowReceiptCompleted(Me, New JALRIVIAGetITRVShowReceiptCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Separate operation with its own action, callback and event, even though the signature
        ''' matches JALRIVIAGetITRVShowReceipt.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetITRVShowReceipt_New", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetITRVShowReceipt_New(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String) As String
            ' The argument array is identical to JALRIVIAGetITRVShowReceipt's. The service tells
            ' the two apart only by this name.
            Dim results() As Object = Me.Invoke("JALRIVIAGetITRVShowReceipt_New", New Object() {userId, Pwd, DOB, AckNo, SCode})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetITRVShowReceipt_NewAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String)
            ' Delegates with Nothing as userState.
            Me.JALRIVIAGetITRVShowReceipt_NewAsync(userId, Pwd, DOB, AckNo, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetITRVShowReceipt_NewAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetITRVShowReceipt_NewOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetITRVShowReceipt_NewOperationCompleted = AddressOf Me.OnJALRIVIAGetITRVShowReceipt_NewOperationCompleted
            End If
            ' Its own cached delegate keeps completions of this operation separate from the plain
            ' ShowReceipt.
            Me.InvokeAsync("JALRIVIAGetITRVShowReceipt_New", New Object() {userId, Pwd, DOB, AckNo, SCode}, Me.JALRIVIAGetITRVShowReceipt_NewOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetITRVShowReceipt_NewOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetITRVShowReceipt_NewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The args are built fresh for each completion, so handlers of one call never see
                ' another call's result.
                RaiseEvent JALRIVIAGetITRVShowReceipt_NewCompleted(Me, New JALRIVIAGetITRVShowReceipt_NewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Four arguments, with no year or acknowledgement number. The array below must keep
        ''' userId, Pwd, DOB, SCode in that order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetRefundStatus", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetRefundStatus(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String) As String
            ' Four slots: userId, Pwd, DOB and SCode at indexes 0 to 3. SCode moves from index 4
            ' in the five-argument operations to index 3 here.
            Dim results() As Object = Me.Invoke("JALRIVIAGetRefundStatus", New Object() {userId, Pwd, DOB, SCode})
            ' A Nothing return is possible if the reply has no content. Test for it before calling
            ' string methods on the result.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetRefundStatusAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String)
            ' Forwards with no state.
            Me.JALRIVIAGetRefundStatusAsync(userId, Pwd, DOB, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetRefundStatusAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetRefundStatusOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetRefundStatusOperationCompleted = AddressOf Me.OnJALRIVIAGetRefundStatusOperationCompleted
            End If
            ' The four-value array is built fresh per call, so overlapping refund queries for
            ' different users do not share arguments.
            Me.InvokeAsync("JALRIVIAGetRefundStatus", New Object() {userId, Pwd, DOB, SCode}, Me.JALRIVIAGetRefundStatusOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetRefundStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetRefundStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A failed refund query arrives as Error in the args. The handler should check it
                ' before reading the result.
                RaiseEvent JALRIVIAGetRefundStatusCompleted(Me, New JALRIVIAGetRefundStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same four-argument shape as JALRIVIAGetRefundStatus. The text returned is passed back
        ''' unparsed.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetReturns", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetReturns(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String) As String
            ' Same four-slot order as JALRIVIAGetRefundStatus. Only the operation name differs on
            ' the wire.
            Dim results() As Object = Me.Invoke("JALRIVIAGetReturns", New Object() {userId, Pwd, DOB, SCode})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetReturnsAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String)
            ' No-state forwarder, like the other short overloads.
            Me.JALRIVIAGetReturnsAsync(userId, Pwd, DOB, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetReturnsAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetReturnsOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetReturnsOperationCompleted = AddressOf Me.OnJALRIVIAGetReturnsOperationCompleted
            End If
            ' Returns at once. The returns list arrives through JALRIVIAGetReturnsCompleted.
            Me.InvokeAsync("JALRIVIAGetReturns", New Object() {userId, Pwd, DOB, SCode}, Me.JALRIVIAGetReturnsOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetReturnsOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetReturnsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Cancelled calls still pass through here, with Cancelled set, if a handler is
                ' attached.
                RaiseEvent JALRIVIAGetReturnsCompleted(Me, New JALRIVIAGetReturnsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same four-argument shape. Any structure in the returned string is left to the caller to
        ''' parse.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetCAList", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetCAList(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String) As String
            ' userId, Pwd, DOB, SCode at indexes 0 to 3, as in the other four-argument operations.
            Dim results() As Object = Me.Invoke("JALRIVIAGetCAList", New Object() {userId, Pwd, DOB, SCode})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetCAListAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String)
            ' Passes Nothing as userState.
            Me.JALRIVIAGetCAListAsync(userId, Pwd, DOB, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetCAListAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetCAListOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetCAListOperationCompleted = AddressOf Me.OnJALRIVIAGetCAListOperationCompleted
            End If
            ' Uses this operation's own callback, so a CA list reply is never mistaken for a
            ' client list reply.
            Me.InvokeAsync("JALRIVIAGetCAList", New Object() {userId, Pwd, DOB, SCode}, Me.JALRIVIAGetCAListOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetCAListOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetCAListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler gets the raw string. Any splitting into records is left to the
                ' handler.
                RaiseEvent JALRIVIAGetCAListCompleted(Me, New JALRIVIAGetCAListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same four-argument shape as JALRIVIAGetCAList, under a different operation name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetCAClientList", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetCAClientList(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String) As String
            ' Shares the four-slot order with JALRIVIAGetCAList. A caller can switch between the
            ' two by name alone.
            Dim results() As Object = Me.Invoke("JALRIVIAGetCAClientList", New Object() {userId, Pwd, DOB, SCode})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetCAClientListAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String)
            ' Forwards with no state.
            Me.JALRIVIAGetCAClientListAsync(userId, Pwd, DOB, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetCAClientListAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetCAClientListOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetCAClientListOperationCompleted = AddressOf Me.OnJALRIVIAGetCAClientListOperationCompleted
            End If
            ' A fresh array per call, so overlapping client list requests for different users stay
            ' separate.
            Me.InvokeAsync("JALRIVIAGetCAClientList", New Object() {userId, Pwd, DOB, SCode}, Me.JALRIVIAGetCAClientListOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetCAClientListOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetCAClientListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results are handed on without being inspected in this method.
                RaiseEvent JALRIVIAGetCAClientListCompleted(Me, New JALRIVIAGetCAClientListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Seven positional arguments. Swapping MembershipNo and AssY, or FormName and SCode, would
        ''' still serialize without error, because all are strings, but the service would read the
        ''' wrong values.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIADisEngageCA", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIADisEngageCA(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal MembershipNo As String, ByVal AssY As String, ByVal FormName As String, ByVal SCode As String) As String
            ' Index map: userId 0, Pwd 1, DOB 2, MembershipNo 3, AssY 4, FormName 5, SCode 6.
            ' SCode is last, at index 6.
            Dim results() As Object = Me.Invoke("JALRIVIADisEngageCA", New Object() {userId, Pwd, DOB, MembershipNo, AssY, FormName, SCode})
            ' Whatever confirmation text the service sends back is returned as is. No success flag
            ' is derived from it here.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIADisEngageCAAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal MembershipNo As String, ByVal AssY As String, ByVal FormName As String, ByVal SCode As String)
            ' Delegates with Nothing as userState, so completions of several disengagements
            ' started this way cannot be told apart.
            Me.JALRIVIADisEngageCAAsync(userId, Pwd, DOB, MembershipNo, AssY, FormName, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIADisEngageCAAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal MembershipNo As String, ByVal AssY As String, ByVal FormName As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIADisEngageCAOperationCompleted Is Nothing) Then
                Me.JALRIVIADisEngageCAOperationCompleted = AddressOf Me.OnJALRIVIADisEngageCAOperationCompleted
            End If
            ' The seven-value array must stay in step with the blocking call's array. Reordering
            ' one without the other sends different element values for the same operation.
            Me.InvokeAsync("JALRIVIADisEngageCA", New Object() {userId, Pwd, DOB, MembershipNo, AssY, FormName, SCode}, Me.JALRIVIADisEngageCAOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIADisEngageCAOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIADisEngageCACompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Faults from the service reach the handler as Error rather than as an exception
                ' thrown on the calling thread.
                RaiseEvent JALRIVIADisEngageCACompleted(Me, New JALRIVIADisEngageCACompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same four-argument shape as the other profile and list operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetITaxProfile", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetITaxProfile(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String) As String
            ' Four slots in the usual order, with SCode last at index 3.
            Dim results() As Object = Me.Invoke("JALRIVIAGetITaxProfile", New Object() {userId, Pwd, DOB, SCode})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetITaxProfileAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String)
            ' No-state forwarder.
            Me.JALRIVIAGetITaxProfileAsync(userId, Pwd, DOB, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetITaxProfileAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetITaxProfileOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetITaxProfileOperationCompleted = AddressOf Me.OnJALRIVIAGetITaxProfileOperationCompleted
            End If
            ' Completion is reported through JALRIVIAGetITaxProfileCompleted only.
            Me.InvokeAsync("JALRIVIAGetITaxProfile", New Object() {userId, Pwd, DOB, SCode}, Me.JALRIVIAGetITaxProfileOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetITaxProfileOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetITaxProfileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The profile string is passed on unparsed inside the Results array.
                RaiseEvent JALRIVIAGetITaxProfileCompleted(Me, New JALRIVIAGetITaxProfileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes only an identifier and SCode, with no user credentials.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetCompanyMasterData", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetCompanyMasterData(ByVal Cin As String, ByVal SCode As String) As String
            ' Only two slots: Cin at index 0 and SCode at index 1. No user credentials travel with
            ' this request.
            Dim results() As Object = Me.Invoke("JALRIVIAGetCompanyMasterData", New Object() {Cin, SCode})
            ' The master data comes back as a single string. Structure, if any, is left to the
            ' caller.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetCompanyMasterDataAsync(ByVal Cin As String, ByVal SCode As String)
            ' Delegates with no state.
            Me.JALRIVIAGetCompanyMasterDataAsync(Cin, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetCompanyMasterDataAsync(ByVal Cin As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetCompanyMasterDataOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetCompanyMasterDataOperationCompleted = AddressOf Me.OnJALRIVIAGetCompanyMasterDataOperationCompleted
            End If
            ' The request carries just Cin and SCode, so many lookups can be issued cheaply side
            ' by side on one proxy.
            Me.InvokeAsync("JALRIVIAGetCompanyMasterData", New Object() {Cin, SCode}, Me.JALRIVIAGetCompanyMasterDataOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetCompanyMasterDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetCompanyMasterDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The same pattern as every other completion method: cast once, then raise with
                ' the four forwarded values.
                RaiseEvent JALRIVIAGetCompanyMasterDataCompleted(Me, New JALRIVIAGetCompanyMasterDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same two-argument shape as JALRIVIAGetCompanyMasterData, keyed by DIN instead of Cin.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetDirectorMasterData", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetDirectorMasterData(ByVal DIN As String, ByVal SCode As String) As String
            ' DIN fills slot 0, where the company lookup puts Cin. The element name differs, so
            ' the two lookups are not interchangeable even though both send two strings.
            Dim results() As Object = Me.Invoke("JALRIVIAGetDirectorMasterData", New Object() {DIN, SCode})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetDirectorMasterDataAsync(ByVal DIN As String, ByVal SCode As String)
            ' Forwards with no state.
            Me.JALRIVIAGetDirectorMasterDataAsync(DIN, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetDirectorMasterDataAsync(ByVal DIN As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetDirectorMasterDataOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetDirectorMasterDataOperationCompleted = AddressOf Me.OnJALRIVIAGetDirectorMasterDataOperationCompleted
            End If
            ' Its own cached callback keeps director and company lookups apart.
            Me.InvokeAsync("JALRIVIAGetDirectorMasterData", New Object() {DIN, SCode}, Me.JALRIVIAGetDirectorMasterDataOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetDirectorMasterDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetDirectorMasterDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive the raw reply string for the DIN that was sent.
                RaiseEvent JALRIVIAGetDirectorMasterDataCompleted(Me, New JALRIVIAGetDirectorMasterDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' VType is sent as a third string. Its accepted values are decided by the service, not
        ''' checked here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetCINMasterDataWithOutCaptcha", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetCINMasterDataWithOutCaptcha(ByVal CIN As String, ByVal SCode As String, ByVal VType As String) As String
            ' Order is CIN, SCode, VType. SCode sits in the middle here, not last.
            Dim results() As Object = Me.Invoke("JALRIVIAGetCINMasterDataWithOutCaptcha", New Object() {CIN, SCode, VType})
            ' The reply is returned whatever VType was sent. A value the service does not accept
            ' still comes back as a string or a fault.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetCINMasterDataWithOutCaptchaAsync(ByVal CIN As String, ByVal SCode As String, ByVal VType As String)
            ' Delegates with Nothing as userState.
            Me.JALRIVIAGetCINMasterDataWithOutCaptchaAsync(CIN, SCode, VType, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetCINMasterDataWithOutCaptchaAsync(ByVal CIN As String, ByVal SCode As String, ByVal VType As String, ByVal userState As Object)
            If (Me.JALRIVIAGetCINMasterDataWithOutCaptchaOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetCINMasterDataWithOutCaptchaOperationCompleted = AddressOf Me.OnJALRIVIAGetCINMasterDataWithOutCaptchaOperationCompleted
            End If
            ' The three values are captured now. Later changes to VType in the caller do not
            ' affect a call already started.
            Me.InvokeAsync("JALRIVIAGetCINMasterDataWithOutCaptcha", New Object() {CIN, SCode, VType}, Me.JALRIVIAGetCINMasterDataWithOutCaptchaOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetCINMasterDataWithOutCaptchaOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetCINMasterDataWithOutCaptchaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raised only on async completion of this lookup.
                RaiseEvent JALRIVIAGetCINMasterDataWithOutCaptchaCompleted(Me, New JALRIVIAGetCINMasterDataWithOutCaptchaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Lookup by company name. The name is sent as given, with no trimming or encoding beyond
        ''' XML escaping.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetCIN", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCIN(ByVal ComName As String, ByVal SCode As String) As String
            ' ComName at index 0 and SCode at index 1. The reply is one string.
            Dim results() As Object = Me.Invoke("GetCIN", New Object() {ComName, SCode})
            ' A Nothing result is possible and is returned as is.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetCINAsync(ByVal ComName As String, ByVal SCode As String)
            ' Forwards with no state.
            Me.GetCINAsync(ComName, SCode, Nothing)
        End Sub

        Public Overloads Sub GetCINAsync(ByVal ComName As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.GetCINOperationCompleted Is Nothing) Then
                Me.GetCINOperationCompleted = AddressOf Me.OnGetCINOperationCompleted
            End If
            ' Several name searches may be in flight at once, each with its own argument array.
            Me.InvokeAsync("GetCIN", New Object() {ComName, SCode}, Me.GetCINOperationCompleted, userState)
        End Sub

        Private Sub OnGetCINOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetCINCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Search results reach the handler unparsed.
                RaiseEvent GetCINCompleted(Me, New GetCINCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' scripcodeData is passed through unchanged as the first element of the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetStockSearch", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStockSearch(ByVal scripcodeData As String, ByVal SCode As String) As String
            ' scripcodeData at index 0 and SCode at index 1, as declared.
            Dim results() As Object = Me.Invoke("GetStockSearch", New Object() {scripcodeData, SCode})
            ' Returned text is passed through unchanged.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetStockSearchAsync(ByVal scripcodeData As String, ByVal SCode As String)
            ' Delegates with Nothing as userState.
            Me.GetStockSearchAsync(scripcodeData, SCode, Nothing)
        End Sub

        Public Overloads Sub GetStockSearchAsync(ByVal scripcodeData As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.GetStockSearchOperationCompleted Is Nothing) Then
                Me.GetStockSearchOperationCompleted = AddressOf Me.OnGetStockSearchOperationCompleted
            End If
            ' The cached callback is shared by every async stock search on this instance.
            Me.InvokeAsync("GetStockSearch", New Object() {scripcodeData, SCode}, Me.GetStockSearchOperationCompleted, userState)
        End Sub

        Private Sub OnGetStockSearchOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetStockSearchCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The args carry the search reply, or the error if the call failed.
                RaiseEvent GetStockSearchCompleted(Me, New GetStockSearchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes only SCode. Every call sends the same single-element request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetLMEData", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLMEData(ByVal SCode As String) As String
            ' A one-element array, SCode only. With no per-call input, repeated calls differ only
            ' in the reply the service chooses to send.
            Dim results() As Object = Me.Invoke("GetLMEData", New Object() {SCode})
            ' The string is returned as received.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetLMEDataAsync(ByVal SCode As String)
            ' Forwards with no state.
            Me.GetLMEDataAsync(SCode, Nothing)
        End Sub

        Public Overloads Sub GetLMEDataAsync(ByVal SCode As String, ByVal userState As Object)
            If (Me.GetLMEDataOperationCompleted Is Nothing) Then
                Me.GetLMEDataOperationCompleted = AddressOf Me.OnGetLMEDataOperationCompleted
            End If
            ' The single-value array still goes through the same wrapped serialization as the
            ' larger operations.
            Me.InvokeAsync("GetLMEData", New Object() {SCode}, Me.GetLMEDataOperationCompleted, userState)
        End Sub

        Private Sub OnGetLMEDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLMEDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completions of GetLMEData never raise GetLMEDataNewCompleted.
                RaiseEvent GetLMEDataCompleted(Me, New GetLMEDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Separate operation from GetLMEData with the same single argument. The two are not
        ''' interchangeable at the wire level.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetLMEDataNew", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLMEDataNew(ByVal SCode As String) As String
            ' Sends the same single SCode as GetLMEData, but the action name differs, so the
            ' service dispatches it separately.
            Dim results() As Object = Me.Invoke("GetLMEDataNew", New Object() {SCode})
            ' No parsing of the reply happens here.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetLMEDataNewAsync(ByVal SCode As String)
            ' No-state forwarder.
            Me.GetLMEDataNewAsync(SCode, Nothing)
        End Sub

        Public Overloads Sub GetLMEDataNewAsync(ByVal SCode As String, ByVal userState As Object)
            If (Me.GetLMEDataNewOperationCompleted Is Nothing) Then
                Me.GetLMEDataNewOperationCompleted = AddressOf Me.OnGetLMEDataNewOperationCompleted
            End If
            ' Uses its own callback field, separate from GetLMEData's.
            Me.InvokeAsync("GetLMEDataNew", New Object() {SCode}, Me.GetLMEDataNewOperationCompleted, userState)
        End Sub

        Private Sub OnGetLMEDataNewOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLMEDataNewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Only GetLMEDataNewCompleted handlers run for this call.
                RaiseEvent GetLMEDataNewCompleted(Me, New GetLMEDataNewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Single-argument operation, like GetLMEData.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetMCXData", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMCXData(ByVal SCode As String) As String
            ' The request holds just SCode.
            Dim results() As Object = Me.Invoke("GetMCXData", New Object() {SCode})
            ' The reply string is handed back whole.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetMCXDataAsync(ByVal SCode As String)
            ' Forwards with Nothing as userState.
            Me.GetMCXDataAsync(SCode, Nothing)
        End Sub

        Public Overloads Sub GetMCXDataAsync(ByVal SCode As String, ByVal userState As Object)
            If (Me.GetMCXDataOperationCompleted Is Nothing) Then
                Me.GetMCXDataOperationCompleted = AddressOf Me.OnGetMCXDataOperationCompleted
            End If
            ' Completes through GetMCXDataCompleted.
            Me.InvokeAsync("GetMCXData", New Object() {SCode}, Me.GetMCXDataOperationCompleted, userState)
        End Sub

        Private Sub OnGetMCXDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetMCXDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The usual forwarding of Results, Error, Cancelled and UserState.
                RaiseEvent GetMCXDataCompleted(Me, New GetMCXDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Data is sent as a plain string. Any inner format it carries is not checked by this
        ''' proxy.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetWMsgKeyData", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetWMsgKeyData(ByVal Data As String, ByVal SCode As String) As String
            ' Data at index 0 and SCode at index 1. Data is escaped for XML by the serializer, so
            ' characters such as < and & arrive intact.
            Dim results() As Object = Me.Invoke("GetWMsgKeyData", New Object() {Data, SCode})
            ' The reply is returned untouched.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetWMsgKeyDataAsync(ByVal Data As String, ByVal SCode As String)
            ' Delegates with no state.
            Me.GetWMsgKeyDataAsync(Data, SCode, Nothing)
        End Sub

        Public Overloads Sub GetWMsgKeyDataAsync(ByVal Data As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.GetWMsgKeyDataOperationCompleted Is Nothing) Then
                Me.GetWMsgKeyDataOperationCompleted = AddressOf Me.OnGetWMsgKeyDataOperationCompleted
            End If
            ' Started calls run independently of later changes to the caller's Data variable.
            Me.InvokeAsync("GetWMsgKeyData", New Object() {Data, SCode}, Me.GetWMsgKeyDataOperationCompleted, userState)
        End Sub

        Private Sub OnGetWMsgKeyDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetWMsgKeyDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler receives the string reply for the Data that was sent.
                RaiseEvent GetWMsgKeyDataCompleted(Me, New GetWMsgKeyDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Three positional string arguments. Note the capital U in UserId: wrapped serialization
        ''' uses the parameter name as the element name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/CPE_Details", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CPE_Details(ByVal UserId As String, ByVal Pwd As String, ByVal SCode As String) As String
            ' UserId, Pwd, SCode at indexes 0 to 2. The element is named UserId, not userId, as
            ' the parameter name sets it.
            Dim results() As Object = Me.Invoke("CPE_Details", New Object() {UserId, Pwd, SCode})
            ' Returned as a string, possibly Nothing.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub CPE_DetailsAsync(ByVal UserId As String, ByVal Pwd As String, ByVal SCode As String)
            ' Forwards with no state.
            Me.CPE_DetailsAsync(UserId, Pwd, SCode, Nothing)
        End Sub

        Public Overloads Sub CPE_DetailsAsync(ByVal UserId As String, ByVal Pwd As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.CPE_DetailsOperationCompleted Is Nothing) Then
                Me.CPE_DetailsOperationCompleted = AddressOf Me.OnCPE_DetailsOperationCompleted
            End If
            ' The three values are packed fresh for each call.
            Me.InvokeAsync("CPE_Details", New Object() {UserId, Pwd, SCode}, Me.CPE_DetailsOperationCompleted, userState)
        End Sub

        Private Sub OnCPE_DetailsOperationCompleted(ByVal arg As Object)
            If (Not (Me.CPE_DetailsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Faults show up as the Error of the args instead of an exception.
                RaiseEvent CPE_DetailsCompleted(Me, New CPE_DetailsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' PkgName and SCode are sent as strings and the answer is returned as text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/Get_App_PlayStore_Version", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Get_App_PlayStore_Version(ByVal PkgName As String, ByVal SCode As String) As String
            ' PkgName at index 0, then SCode at index 1.
            Dim results() As Object = Me.Invoke("Get_App_PlayStore_Version", New Object() {PkgName, SCode})
            ' Any version text the service sends is returned without comparison or parsing.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub Get_App_PlayStore_VersionAsync(ByVal PkgName As String, ByVal SCode As String)
            ' No-state forwarder.
            Me.Get_App_PlayStore_VersionAsync(PkgName, SCode, Nothing)
        End Sub

        Public Overloads Sub Get_App_PlayStore_VersionAsync(ByVal PkgName As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.Get_App_PlayStore_VersionOperationCompleted Is Nothing) Then
                Me.Get_App_PlayStore_VersionOperationCompleted = AddressOf Me.OnGet_App_PlayStore_VersionOperationCompleted
            End If
            ' Completes through Get_App_PlayStore_VersionCompleted only.
            Me.InvokeAsync("Get_App_PlayStore_Version", New Object() {PkgName, SCode}, Me.Get_App_PlayStore_VersionOperationCompleted, userState)
        End Sub

        Private Sub OnGet_App_PlayStore_VersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.Get_App_PlayStore_VersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply string travels inside the Results array.
                RaiseEvent Get_App_PlayStore_VersionCompleted(Me, New Get_App_PlayStore_VersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' VideoData is sent as base64 inside the SOAP body, so the whole file is held in memory
        ''' and grows by about a third on the wire. A 30,000,000-byte file becomes roughly
        ''' 40,000,000 characters of request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/Upload_Video_with", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Upload_Video_with(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal VideoData() As Byte, ByVal VName As String, ByVal SCode As String) As String
            ' The byte array is placed in the request as given. A Nothing array is serialized as
            ' an absent element rather than an empty one.
            Dim results() As Object = Me.Invoke("Upload_Video_with", New Object() {VideoData, VName, SCode})
            ' The only feedback from the upload is this returned string. No byte count or checksum
            ' is produced here.
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' The async overloads take the same byte array. It must not be changed until the Completed
        ''' event fires, because serialization happens after this method returns.
        ''' </summary>
        Public Overloads Sub Upload_Video_withAsync(ByVal VideoData() As Byte, ByVal VName As String, ByVal SCode As String)
            Me.Upload_Video_withAsync(VideoData, VName, SCode, Nothing)
        End Sub

        ''' <summary>
        ''' The full overload is where a distinct userState should be supplied if several uploads
        ''' run at once.
        ''' </summary>
        Public Overloads Sub Upload_Video_withAsync(ByVal VideoData() As Byte, ByVal VName As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.Upload_Video_withOperationCompleted Is Nothing) Then
                Me.Upload_Video_withOperationCompleted = AddressOf Me.OnUpload_Video_withOperationCompleted
            End If
            ' Base64 grows the payload as 4 × ceiling(n / 3) characters. A 1,000-byte array
            ' becomes 1,336 characters, and a 2-byte array becomes 4 characters with padding.
            Me.InvokeAsync("Upload_Video_with", New Object() {VideoData, VName, SCode}, Me.Upload_Video_withOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs after the whole request has been sent and the reply has been read, or after a
        ''' failure.
        ''' </summary>
        Private Sub OnUpload_Video_withOperationCompleted(ByVal arg As Object)
            If (Not (Me.Upload_Video_withCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Upload errors, including transport failures partway through, arrive here as
                ' Error when a handler is attached.
                RaiseEvent Upload_Video_withCompleted(Me, New Upload_Video_withCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Single-argument operation with only SCode.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/MDAMControl", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MDAMControl(ByVal SCode As String) As String
            ' A single SCode element makes up the whole request.
            Dim results() As Object = Me.Invoke("MDAMControl", New Object() {SCode})
            ' Returned as received.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub MDAMControlAsync(ByVal SCode As String)
            ' Forwards with Nothing as userState.
            Me.MDAMControlAsync(SCode, Nothing)
        End Sub

        Public Overloads Sub MDAMControlAsync(ByVal SCode As String, ByVal userState As Object)
            If (Me.MDAMControlOperationCompleted Is Nothing) Then
                Me.MDAMControlOperationCompleted = AddressOf Me.OnMDAMControlOperationCompleted
            End If
            ' Completes through MDAMControlCompleted.
            Me.InvokeAsync("MDAMControl", New Object() {SCode}, Me.MDAMControlOperationCompleted, userState)
        End Sub

        Private Sub OnMDAMControlOperationCompleted(ByVal arg As Object)
            If (Not (Me.MDAMControlCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The usual four values are forwarded to the handler.
                RaiseEvent MDAMControlCompleted(Me, New MDAMControlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Single-argument operation. The rates come back as one unparsed string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetExchangeRates", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetExchangeRates(ByVal SCode As String) As String
            ' One element, SCode. Rates, whatever their layout, come back in a single string.
            Dim results() As Object = Me.Invoke("GetExchangeRates", New Object() {SCode})
            ' No number parsing happens here, so culture settings on the client do not affect the
            ' returned text.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetExchangeRatesAsync(ByVal SCode As String)
            ' No-state forwarder.
            Me.GetExchangeRatesAsync(SCode, Nothing)
        End Sub

        Public Overloads Sub GetExchangeRatesAsync(ByVal SCode As String, ByVal userState As Object)
            If (Me.GetExchangeRatesOperationCompleted Is Nothing) Then
                Me.GetExchangeRatesOperationCompleted = AddressOf Me.OnGetExchangeRatesOperationCompleted
            End If
            ' Each call builds its own one-element array.
            Me.InvokeAsync("GetExchangeRates", New Object() {SCode}, Me.GetExchangeRatesOperationCompleted, userState)
        End Sub

        Private Sub OnGetExchangeRatesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetExchangeRatesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler gets the unparsed rates string.
                RaiseEvent GetExchangeRatesCompleted(Me, New GetExchangeRatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' SCode comes first here, unlike most operations where it is last. Keep the argument order
        ''' exactly as declared.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetGpsLoc_Dist", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetGpsLoc_Dist(ByVal SCode As String, ByVal FromLatLong As String, ByVal ToLatLong As String) As String
            ' Index map: SCode 0, FromLatLong 1, ToLatLong 2. The coordinate strings go out
            ' exactly as formatted by the caller.
            Dim results() As Object = Me.Invoke("GetGpsLoc_Dist", New Object() {SCode, FromLatLong, ToLatLong})
            ' The result is whatever text the service computes. No numeric distance is extracted
            ' here.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetGpsLoc_DistAsync(ByVal SCode As String, ByVal FromLatLong As String, ByVal ToLatLong As String)
            ' Forwards with no state.
            Me.GetGpsLoc_DistAsync(SCode, FromLatLong, ToLatLong, Nothing)
        End Sub

        Public Overloads Sub GetGpsLoc_DistAsync(ByVal SCode As String, ByVal FromLatLong As String, ByVal ToLatLong As String, ByVal userState As Object)
            If (Me.GetGpsLoc_DistOperationCompleted Is Nothing) Then
                Me.GetGpsLoc_DistOperationCompleted = AddressOf Me.OnGetGpsLoc_DistOperationCompleted
            End If
            ' The same three-slot order as the blocking call, with SCode first.
            Me.InvokeAsync("GetGpsLoc_Dist", New Object() {SCode, FromLatLong, ToLatLong}, Me.GetGpsLoc_DistOperationCompleted, userState)
        End Sub

        Private Sub OnGetGpsLoc_DistOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetGpsLoc_DistCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive the reply for the coordinate pair that was sent.
                RaiseEvent GetGpsLoc_DistCompleted(Me, New GetGpsLoc_DistCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Eleven positional arguments, mixing String, Boolean and Integer. IsHtmlFormat and
        ''' EnableSSl serialize as XML booleans, and Port as an xsd:int in the range −2,147,483,648
        ''' to 2,147,483,647.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/SendEMail", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendEMail(ByVal MailFrom As String, ByVal MailFromName As String, ByVal MailTo As String, ByVal Subject As String, ByVal TextMessage As String, ByVal IsHtmlFormat As Boolean, ByVal Pwd As String, ByVal HostName As String, ByVal Port As Integer, ByVal EnableSSl As Boolean, ByVal SCODE As String) As String
            ' The array order must follow the parameter list exactly. Two Booleans sit in slots 5
            ' and 9, and exchanging them would still compile.
            Dim results() As Object = Me.Invoke("SendEMail", New Object() {MailFrom, MailFromName, MailTo, Subject, TextMessage, IsHtmlFormat, Pwd, HostName, Port, EnableSSl, SCODE})
            ' Index map: MailFrom 0, MailFromName 1, MailTo 2, Subject 3, TextMessage 4,
            ' IsHtmlFormat 5, Pwd 6, HostName 7, Port 8, EnableSSl 9, SCODE 10. The reply is a
            ' status string.
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' The short overload still needs all eleven values. Only userState is defaulted to
        ''' Nothing.
        ''' </summary>
        Public Overloads Sub SendEMailAsync(ByVal MailFrom As String, ByVal MailFromName As String, ByVal MailTo As String, ByVal Subject As String, ByVal TextMessage As String, ByVal IsHtmlFormat As Boolean, ByVal Pwd As String, ByVal HostName As String, ByVal Port As Integer, ByVal EnableSSl As Boolean, ByVal SCODE As String)
            ' Nothing here checks Port's range, so a value such as 70,000 is sent unchanged and
            ' any rejection comes from the service.
            Me.SendEMailAsync(MailFrom, MailFromName, MailTo, Subject, TextMessage, IsHtmlFormat, Pwd, HostName, Port, EnableSSl, SCODE, Nothing)
        End Sub

        ''' <summary>
        ''' The full overload appends userState after SCODE. The eleven message values keep their
        ''' order.
        ''' </summary>
        Public Overloads Sub SendEMailAsync(ByVal MailFrom As String, ByVal MailFromName As String, ByVal MailTo As String, ByVal Subject As String, ByVal TextMessage As String, ByVal IsHtmlFormat As Boolean, ByVal Pwd As String, ByVal HostName As String, ByVal Port As Integer, ByVal EnableSSl As Boolean, ByVal SCODE As String, ByVal userState As Object)
            If (Me.SendEMailOperationCompleted Is Nothing) Then
                Me.SendEMailOperationCompleted = AddressOf Me.OnSendEMailOperationCompleted
            End If
            ' The array order must match the blocking call's array slot for slot. Both Booleans
            ' and the Integer are boxed here.
            Me.InvokeAsync("SendEMail", New Object() {MailFrom, MailFromName, MailTo, Subject, TextMessage, IsHtmlFormat, Pwd, HostName, Port, EnableSSl, SCODE}, Me.SendEMailOperationCompleted, userState)
        End Sub

        Private Sub OnSendEMailOperationCompleted(ByVal arg As Object)
            If (Not (Me.SendEMailCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A send failure reported by the service arrives either as a fault in Error or
                ' inside the returned text.
                RaiseEvent SendEMailCompleted(Me, New SendEMailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' MailToList is serialized as a repeated element list. A Nothing array and an empty array
        ''' do not necessarily produce the same request body.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/SendBulkEMail", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendBulkEMail(ByVal MailFrom As String, ByVal MailFromName As String, ByVal MailToList() As String, ByVal Subject As String, ByVal TextMessage As String, ByVal IsHtmlFormat As Boolean, ByVal Pwd As String, ByVal HostName As String, ByVal Port As Integer, ByVal EnableSSl As Boolean, ByVal SCODE As String) As String
            ' Same eleven-slot layout as SendEMail, except that slot 2 holds a String array
            ' instead of a single address.
            Dim results() As Object = Me.Invoke("SendBulkEMail", New Object() {MailFrom, MailFromName, MailToList, Subject, TextMessage, IsHtmlFormat, Pwd, HostName, Port, EnableSSl, SCODE})
            ' One reply string covers the whole list. No per-recipient result is returned here.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub SendBulkEMailAsync(ByVal MailFrom As String, ByVal MailFromName As String, ByVal MailToList() As String, ByVal Subject As String, ByVal TextMessage As String, ByVal IsHtmlFormat As Boolean, ByVal Pwd As String, ByVal HostName As String, ByVal Port As Integer, ByVal EnableSSl As Boolean, ByVal SCODE As String)
            ' Forwards the array reference and the ten other values, with userState Nothing.
            Me.SendBulkEMailAsync(MailFrom, MailFromName, MailToList, Subject, TextMessage, IsHtmlFormat, Pwd, HostName, Port, EnableSSl, SCODE, Nothing)
        End Sub

        ''' <summary>
        ''' The caller's MailToList array should not be changed until completion, because it is
        ''' serialized after this method returns.
        ''' </summary>
        Public Overloads Sub SendBulkEMailAsync(ByVal MailFrom As String, ByVal MailFromName As String, ByVal MailToList() As String, ByVal Subject As String, ByVal TextMessage As String, ByVal IsHtmlFormat As Boolean, ByVal Pwd As String, ByVal HostName As String, ByVal Port As Integer, ByVal EnableSSl As Boolean, ByVal SCODE As String, ByVal userState As Object)
            If (Me.SendBulkEMailOperationCompleted Is Nothing) Then
                Me.SendBulkEMailOperationCompleted = AddressOf Me.OnSendBulkEMailOperationCompleted
            End If
            ' The recipient array is placed in slot 2 by reference, alongside the ten scalar
            ' values.
            Me.InvokeAsync("SendBulkEMail", New Object() {MailFrom, MailFromName, MailToList, Subject, TextMessage, IsHtmlFormat, Pwd, HostName, Port, EnableSSl, SCODE}, Me.SendBulkEMailOperationCompleted, userState)
        End Sub

        Private Sub OnSendBulkEMailOperationCompleted(ByVal arg As Object)
            If (Not (Me.SendBulkEMailCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completion of a bulk send is reported once, for the whole list.
                RaiseEvent SendBulkEMailCompleted(Me, New SendBulkEMailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' MNo is a Single, so only integers up to 16,777,216 are held exactly. Larger values are
        ''' rounded before sending: 123456789 goes out as 123456792.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetJALRIVIAElect", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetJALRIVIAElect(ByVal MNo As Single, ByVal Mob As String) As String
            ' The Single is boxed into the array and serialized as xsd:float, so any rounding has
            ' already happened here.
            Dim results() As Object = Me.Invoke("GetJALRIVIAElect", New Object() {MNo, Mob})
            ' The reply is one string, which may be Nothing.
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' An Integer argument widens to Single here, so 20,000,001 is sent as 20,000,000: above
        ''' 16,777,216 only even values are exact, and the tie goes to the even neighbour. Likewise
        ''' 16,777,217 becomes 16,777,216.
        ''' </summary>
        Public Overloads Sub GetJALRIVIAElectAsync(ByVal MNo As Single, ByVal Mob As String)
            Me.GetJALRIVIAElectAsync(MNo, Mob, Nothing)
        End Sub

        ''' <summary>
        ''' The Single is boxed when the array is built below, so any rounding has already happened
        ''' before the call starts.
        ''' </summary>
        Public Overloads Sub GetJALRIVIAElectAsync(ByVal MNo As Single, ByVal Mob As String, ByVal userState As Object)
            If (Me.GetJALRIVIAElectOperationCompleted Is Nothing) Then
                Me.GetJALRIVIAElectOperationCompleted = AddressOf Me.OnGetJALRIVIAElectOperationCompleted
            End If
            ' MNo sits at index 0 and Mob at index 1. There is no SCode element in this request.
            Me.InvokeAsync("GetJALRIVIAElect", New Object() {MNo, Mob}, Me.GetJALRIVIAElectOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs when an async GetJALRIVIAElect call ends in any way.
        ''' </summary>
        Private Sub OnGetJALRIVIAElectOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetJALRIVIAElectCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler cannot see the rounded MNo that was actually sent, only the reply.
                RaiseEvent GetJALRIVIAElectCompleted(Me, New GetJALRIVIAElectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' DDate is a string, so its format is whatever the caller supplies. No date parsing or
        ''' validation happens in this proxy.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetJALRIVIAElectDOBList", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetJALRIVIAElectDOBList(ByVal DDate As String, ByVal SCODE As String) As String
            ' DDate at index 0, then SCODE at index 1.
            Dim results() As Object = Me.Invoke("GetJALRIVIAElectDOBList", New Object() {DDate, SCODE})
            ' Returned without interpretation.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetJALRIVIAElectDOBListAsync(ByVal DDate As String, ByVal SCODE As String)
            ' Forwards with Nothing as userState.
            Me.GetJALRIVIAElectDOBListAsync(DDate, SCODE, Nothing)
        End Sub

        Public Overloads Sub GetJALRIVIAElectDOBListAsync(ByVal DDate As String, ByVal SCODE As String, ByVal userState As Object)
            If (Me.GetJALRIVIAElectDOBListOperationCompleted Is Nothing) Then
                Me.GetJALRIVIAElectDOBListOperationCompleted = AddressOf Me.OnGetJALRIVIAElectDOBListOperationCompleted
            End If
            ' The date string is sent exactly as passed, so two callers using different date
            ' formats send different requests.
            Me.InvokeAsync("GetJALRIVIAElectDOBList", New Object() {DDate, SCODE}, Me.GetJALRIVIAElectDOBListOperationCompleted, userState)
        End Sub

        Private Sub OnGetJALRIVIAElectDOBListOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetJALRIVIAElectDOBListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The list reply is forwarded unparsed.
                RaiseEvent GetJALRIVIAElectDOBListCompleted(Me, New GetJALRIVIAElectDOBListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' No SCode argument here. The request carries only Name and City.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetJALRIVIAElectSearch", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetJALRIVIAElectSearch(ByVal Name As String, ByVal City As String) As String
            ' Name at index 0 and City at index 1, both escaped for XML only.
            Dim results() As Object = Me.Invoke("GetJALRIVIAElectSearch", New Object() {Name, City})
            ' Returns the service's text, possibly Nothing.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetJALRIVIAElectSearchAsync(ByVal Name As String, ByVal City As String)
            ' No-state forwarder.
            Me.GetJALRIVIAElectSearchAsync(Name, City, Nothing)
        End Sub

        Public Overloads Sub GetJALRIVIAElectSearchAsync(ByVal Name As String, ByVal City As String, ByVal userState As Object)
            If (Me.GetJALRIVIAElectSearchOperationCompleted Is Nothing) Then
                Me.GetJALRIVIAElectSearchOperationCompleted = AddressOf Me.OnGetJALRIVIAElectSearchOperationCompleted
            End If
            ' Several searches can run together, each with its own pair of values.
            Me.InvokeAsync("GetJALRIVIAElectSearch", New Object() {Name, City}, Me.GetJALRIVIAElectSearchOperationCompleted, userState)
        End Sub

        Private Sub OnGetJALRIVIAElectSearchOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetJALRIVIAElectSearchCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler gets the search reply for its call only.
                RaiseEvent GetJALRIVIAElectSearchCompleted(Me, New GetJALRIVIAElectSearchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Thirteen positional strings. Because every slot is a String, a misordered argument
        ''' compiles and serializes but reaches the service as the wrong field.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/GetChatorium", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetChatorium(ByVal CId As String, ByVal UId As String, ByVal Pwd As String, ByVal IEMI As String, ByVal Network As String, ByVal mob As String, ByVal Scode As String, ByVal ACTION As String, ByVal GLTable As String, ByVal SConn As String, ByVal GLPid As String, ByVal ToID As String, ByVal Msg As String) As String
            ' SCode sits at index 6, between mob and ACTION, not last, and Msg at index 12 is
            ' last. EmgmtReminder shares the first eight slots and then inserts FormType at index
            ' 8, so GLTable moves from index 8 here to index 9 there.
            Dim results() As Object = Me.Invoke("GetChatorium", New Object() {CId, UId, Pwd, IEMI, Network, mob, Scode, ACTION, GLTable, SConn, GLPid, ToID, Msg})
            ' One reply string, whatever ACTION was requested.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetChatoriumAsync(ByVal CId As String, ByVal UId As String, ByVal Pwd As String, ByVal IEMI As String, ByVal Network As String, ByVal mob As String, ByVal Scode As String, ByVal ACTION As String, ByVal GLTable As String, ByVal SConn As String, ByVal GLPid As String, ByVal ToID As String, ByVal Msg As String)
            ' All thirteen values are forwarded in order, plus Nothing for state.
            Me.GetChatoriumAsync(CId, UId, Pwd, IEMI, Network, mob, Scode, ACTION, GLTable, SConn, GLPid, ToID, Msg, Nothing)
        End Sub

        ''' <summary>
        ''' The full overload adds userState as a fourteenth argument. The thirteen request values
        ''' keep their positions.
        ''' </summary>
        Public Overloads Sub GetChatoriumAsync(ByVal CId As String, ByVal UId As String, ByVal Pwd As String, ByVal IEMI As String, ByVal Network As String, ByVal mob As String, ByVal Scode As String, ByVal ACTION As String, ByVal GLTable As String, ByVal SConn As String, ByVal GLPid As String, ByVal ToID As String, ByVal Msg As String, ByVal userState As Object)
            If (Me.GetChatoriumOperationCompleted Is Nothing) Then
                Me.GetChatoriumOperationCompleted = AddressOf Me.OnGetChatoriumOperationCompleted
            End If
            ' This array and the blocking call's array must list the same thirteen names in the
            ' same order.
            Me.InvokeAsync("GetChatorium", New Object() {CId, UId, Pwd, IEMI, Network, mob, Scode, ACTION, GLTable, SConn, GLPid, ToID, Msg}, Me.GetChatoriumOperationCompleted, userState)
        End Sub

        Private Sub OnGetChatoriumOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetChatoriumCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply reaches the handler without regard to which ACTION was sent. The
                ' handler must know that from its own state.
                RaiseEvent GetChatoriumCompleted(Me, New GetChatoriumCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Thirty-two positional arguments. The Byte parameters accept only 0 to 255, and
        ''' converting a larger Integer to Byte in VB raises OverflowException before the call is
        ''' made.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/EmgmtReminder", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EmgmtReminder(ByVal CId As String, ByVal UId As String, ByVal Pwd As String, ByVal IEMI As String, ByVal Network As String, ByVal mob As String, ByVal Scode As String, ByVal ACTION As String, ByVal FormType As String, ByVal GLTable As String, ByVal SConn As String, ByVal GLPid As String, ByVal RemFor As String, ByVal Title As String, ByVal Desc As String, ByVal TargetDateTime As String, ByVal CurDateTime As String, ByVal ChkTarget As Byte, ByVal StandRem As Byte, ByVal RemDateTime As String, ByVal SmsImd As Byte, ByVal EmailImd As Byte, ByVal SmsOnDue As Byte, ByVal EmailOnDue As Byte, ByVal P1SmsOverDue As Byte, ByVal P1EmailOverDue As Byte, ByVal AlertSmsComp As Byte, ByVal EmailComp As Byte, ByVal AlertSmsOverDue As Byte, ByVal AlertEmailOverDue As Byte, ByVal SmsOverDue As String, ByVal EmailOverDue As String) As String
            ' The order in this array must match the declared parameters one for one. Inserting or
            ' removing a parameter means changing the signature, both async overloads and this
            ' array together.
            Dim results() As Object = Me.Invoke("EmgmtReminder", New Object() {CId, UId, Pwd, IEMI, Network, mob, Scode, ACTION, FormType, GLTable, SConn, GLPid, RemFor, Title, Desc, TargetDateTime, CurDateTime, ChkTarget, StandRem, RemDateTime, SmsImd, EmailImd, SmsOnDue, EmailOnDue, P1SmsOverDue, P1EmailOverDue, AlertSmsComp, EmailComp, AlertSmsOverDue, AlertEmailOverDue, SmsOverDue, EmailOverDue})
            ' The single reply string is all that comes back for the 32 values sent.
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Forwards every argument plus Nothing as userState. Any change to the parameter list has
        ''' to be repeated here.
        ''' </summary>
        Public Overloads Sub EmgmtReminderAsync(ByVal CId As String, ByVal UId As String, ByVal Pwd As String, ByVal IEMI As String, ByVal Network As String, ByVal mob As String, ByVal Scode As String, ByVal ACTION As String, ByVal FormType As String, ByVal GLTable As String, ByVal SConn As String, ByVal GLPid As String, ByVal RemFor As String, ByVal Title As String, ByVal Desc As String, ByVal TargetDateTime As String, ByVal CurDateTime As String, ByVal ChkTarget As Byte, ByVal StandRem As Byte, ByVal RemDateTime As String, ByVal SmsImd As Byte, ByVal EmailImd As Byte, ByVal SmsOnDue As Byte, ByVal EmailOnDue As Byte, ByVal P1SmsOverDue As Byte, ByVal P1EmailOverDue As Byte, ByVal AlertSmsComp As Byte, ByVal EmailComp As Byte, ByVal AlertSmsOverDue As Byte, ByVal AlertEmailOverDue As Byte, ByVal SmsOverDue As String, ByVal EmailOverDue As String)
            ' Forwards all 32 values in order, appending Nothing as userState.
            Me.EmgmtReminderAsync(CId, UId, Pwd, IEMI, Network, mob, Scode, ACTION, FormType, GLTable, SConn, GLPid, RemFor, Title, Desc, TargetDateTime, CurDateTime, ChkTarget, StandRem, RemDateTime, SmsImd, EmailImd, SmsOnDue, EmailOnDue, P1SmsOverDue, P1EmailOverDue, AlertSmsComp, EmailComp, AlertSmsOverDue, AlertEmailOverDue, SmsOverDue, EmailOverDue, Nothing)
        End Sub

        ''' <summary>
        ''' Same 32 arguments as the blocking call, plus userState in the last position.
        ''' </summary>
        Public Overloads Sub EmgmtReminderAsync(ByVal CId As String, ByVal UId As String, ByVal Pwd As String, ByVal IEMI As String, ByVal Network As String, ByVal mob As String, ByVal Scode As String, ByVal ACTION As String, ByVal FormType As String, ByVal GLTable As String, ByVal SConn As String, ByVal GLPid As String, ByVal RemFor As String, ByVal Title As String, ByVal Desc As String, ByVal TargetDateTime As String, ByVal CurDateTime As String, ByVal ChkTarget As Byte, ByVal StandRem As Byte, ByVal RemDateTime As String, ByVal SmsImd As Byte, ByVal EmailImd As Byte, ByVal SmsOnDue As Byte, ByVal EmailOnDue As Byte, ByVal P1SmsOverDue As Byte, ByVal P1EmailOverDue As Byte, ByVal AlertSmsComp As Byte, ByVal EmailComp As Byte, ByVal AlertSmsOverDue As Byte, ByVal AlertEmailOverDue As Byte, ByVal SmsOverDue As String, ByVal EmailOverDue As String, ByVal userState As Object)
            ' Even with 32 arguments, only one callback is cached for this operation.
            If (Me.EmgmtReminderOperationCompleted Is Nothing) Then
                Me.EmgmtReminderOperationCompleted = AddressOf Me.OnEmgmtReminderOperationCompleted
            End If
            ' Index map: strings at 0 to 16, Byte values at 17 and 18, a string at 19, Byte values
            ' at 20 to 29, strings at 30 and 31. That is twelve Byte and twenty String values.
            Me.InvokeAsync("EmgmtReminder", New Object() {CId, UId, Pwd, IEMI, Network, mob, Scode, ACTION, FormType, GLTable, SConn, GLPid, RemFor, Title, Desc, TargetDateTime, CurDateTime, ChkTarget, StandRem, RemDateTime, SmsImd, EmailImd, SmsOnDue, EmailOnDue, P1SmsOverDue, P1EmailOverDue, AlertSmsComp, EmailComp, AlertSmsOverDue, AlertEmailOverDue, SmsOverDue, EmailOverDue}, Me.EmgmtReminderOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs once per async EmgmtReminder call when it finishes, fails or is cancelled.
        ''' </summary>
        Private Sub OnEmgmtReminderOperationCompleted(ByVal arg As Object)
            If (Not (Me.EmgmtReminderCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reminder values that were sent are not echoed back. Only the service reply
                ' is forwarded.
                RaiseEvent EmgmtReminderCompleted(Me, New EmgmtReminderCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Fbool is a Byte, so only 0 to 255 can be sent. The result is a base64-decoded byte
        ''' array, Nothing if the element is absent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetZALVERIXForm_Pdf", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetZALVERIXForm_Pdf(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal assYear As String, ByVal Fbool As Byte, ByVal SCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Fbool sits at index 5, between assYear and SCode. As a Byte it serializes as an
            ' unsigned byte number, so a caller holding a Boolean must convert it first.
            Dim results() As Object = Me.Invoke("JALRIVIAGetZALVERIXForm_Pdf", New Object() {userId, Pwd, DOB, AckNo, assYear, Fbool, SCode})
            ' Cast directly to Byte(). If the service returns a different element type,
            ' deserialization fails inside Invoke rather than at this cast.
            Return CType(results(0),Byte())
        End Function

        ''' <summary>
        ''' Forwards the seven values with userState Nothing.
        ''' </summary>
        Public Overloads Sub JALRIVIAGetZALVERIXForm_PdfAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal assYear As String, ByVal Fbool As Byte, ByVal SCode As String)
            ' Under Option Strict On, an Integer argument for Fbool needs an explicit CByte at the
            ' call site. With Option Strict Off, a value above 255 raises OverflowException when
            ' it is converted.
            Me.JALRIVIAGetZALVERIXForm_PdfAsync(userId, Pwd, DOB, AckNo, assYear, Fbool, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetZALVERIXForm_PdfAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal assYear As String, ByVal Fbool As Byte, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetZALVERIXForm_PdfOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetZALVERIXForm_PdfOperationCompleted = AddressOf Me.OnJALRIVIAGetZALVERIXForm_PdfOperationCompleted
            End If
            ' The byte reply is decoded from base64 before the handler sees it. A 3,000-byte
            ' result travels as 4,000 characters.
            Me.InvokeAsync("JALRIVIAGetZALVERIXForm_Pdf", New Object() {userId, Pwd, DOB, AckNo, assYear, Fbool, SCode}, Me.JALRIVIAGetZALVERIXForm_PdfOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetZALVERIXForm_PdfOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetZALVERIXForm_PdfCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The decoded array arrives through the args' Results. It may be Nothing if the
                ' reply had no content.
                RaiseEvent JALRIVIAGetZALVERIXForm_PdfCompleted(Me, New JALRIVIAGetZALVERIXForm_PdfCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The three strings are sent to the service unchanged. This proxy does no escaping beyond
        ''' what XML serialization applies.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/Club_Caldemex_GetImg", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Club_Caldemex_GetImg(ByVal TabName As String, ByVal SelectQry As String, ByVal TempCode As String) As String
            ' TabName at index 0, SelectQry at index 1 and TempCode at index 2.
            Dim results() As Object = Me.Invoke("Club_Caldemex_GetImg", New Object() {TabName, SelectQry, TempCode})
            ' The reply is text, not a byte array, even though an image may be involved.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub Club_Caldemex_GetImgAsync(ByVal TabName As String, ByVal SelectQry As String, ByVal TempCode As String)
            ' Forwards with Nothing as userState.
            Me.Club_Caldemex_GetImgAsync(TabName, SelectQry, TempCode, Nothing)
        End Sub

        Public Overloads Sub Club_Caldemex_GetImgAsync(ByVal TabName As String, ByVal SelectQry As String, ByVal TempCode As String, ByVal userState As Object)
            If (Me.Club_Caldemex_GetImgOperationCompleted Is Nothing) Then
                Me.Club_Caldemex_GetImgOperationCompleted = AddressOf Me.OnClub_Caldemex_GetImgOperationCompleted
            End If
            ' The three strings are fixed in the array at call time.
            Me.InvokeAsync("Club_Caldemex_GetImg", New Object() {TabName, SelectQry, TempCode}, Me.Club_Caldemex_GetImgOperationCompleted, userState)
        End Sub

        Private Sub OnClub_Caldemex_GetImgOperationCompleted(ByVal arg As Object)
            If (Not (Me.Club_Caldemex_GetImgCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completes through Club_Caldemex_GetImgCompleted only.
                RaiseEvent Club_Caldemex_GetImgCompleted(Me, New Club_Caldemex_GetImgCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' CCount is a String, not a number, so it is sent exactly as formatted by the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/Club_Caldemex_Sync", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Club_Caldemex_Sync(ByVal TabName As String, ByVal CCount As String, ByVal StQry As String, ByVal TempCode As String) As String
            ' TabName, CCount, StQry, TempCode at indexes 0 to 3. CCount is sent as text, so "010"
            ' and "10" are different requests.
            Dim results() As Object = Me.Invoke("Club_Caldemex_Sync", New Object() {TabName, CCount, StQry, TempCode})
            ' Returned unparsed.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub Club_Caldemex_SyncAsync(ByVal TabName As String, ByVal CCount As String, ByVal StQry As String, ByVal TempCode As String)
            ' No-state forwarder.
            Me.Club_Caldemex_SyncAsync(TabName, CCount, StQry, TempCode, Nothing)
        End Sub

        Public Overloads Sub Club_Caldemex_SyncAsync(ByVal TabName As String, ByVal CCount As String, ByVal StQry As String, ByVal TempCode As String, ByVal userState As Object)
            If (Me.Club_Caldemex_SyncOperationCompleted Is Nothing) Then
                Me.Club_Caldemex_SyncOperationCompleted = AddressOf Me.OnClub_Caldemex_SyncOperationCompleted
            End If
            ' The four values are captured for this call alone.
            Me.InvokeAsync("Club_Caldemex_Sync", New Object() {TabName, CCount, StQry, TempCode}, Me.Club_Caldemex_SyncOperationCompleted, userState)
        End Sub

        Private Sub OnClub_Caldemex_SyncOperationCompleted(ByVal arg As Object)
            If (Not (Me.Club_Caldemex_SyncCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The sync reply reaches the handler inside Results.
                RaiseEvent Club_Caldemex_SyncCompleted(Me, New Club_Caldemex_SyncCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same four-argument shape as Club_Caldemex_Sync, under its own operation name and event.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/Club_Caldemex_Booking_Sync", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Club_Caldemex_Booking_Sync(ByVal TabName As String, ByVal CCount As String, ByVal StQry As String, ByVal TempCode As String) As String
            ' Same slot order as Club_Caldemex_Sync. Only the operation name differs.
            Dim results() As Object = Me.Invoke("Club_Caldemex_Booking_Sync", New Object() {TabName, CCount, StQry, TempCode})
            ' Returned as received.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub Club_Caldemex_Booking_SyncAsync(ByVal TabName As String, ByVal CCount As String, ByVal StQry As String, ByVal TempCode As String)
            ' Forwards with no state.
            Me.Club_Caldemex_Booking_SyncAsync(TabName, CCount, StQry, TempCode, Nothing)
        End Sub

        Public Overloads Sub Club_Caldemex_Booking_SyncAsync(ByVal TabName As String, ByVal CCount As String, ByVal StQry As String, ByVal TempCode As String, ByVal userState As Object)
            If (Me.Club_Caldemex_Booking_SyncOperationCompleted Is Nothing) Then
                Me.Club_Caldemex_Booking_SyncOperationCompleted = AddressOf Me.OnClub_Caldemex_Booking_SyncOperationCompleted
            End If
            ' Uses its own callback, so a booking sync never raises Club_Caldemex_SyncCompleted.
            Me.InvokeAsync("Club_Caldemex_Booking_Sync", New Object() {TabName, CCount, StQry, TempCode}, Me.Club_Caldemex_Booking_SyncOperationCompleted, userState)
        End Sub

        Private Sub OnClub_Caldemex_Booking_SyncOperationCompleted(ByVal arg As Object)
            If (Not (Me.Club_Caldemex_Booking_SyncCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are forwarded unchanged.
                RaiseEvent Club_Caldemex_Booking_SyncCompleted(Me, New Club_Caldemex_Booking_SyncCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Photo1 is a String, not a byte array. Any image data must already be encoded as text by
        ''' the caller, and it grows the request by its full length.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/Club_Caldemex_SetImg", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Club_Caldemex_SetImg(ByVal TabName As String, ByVal Photo1 As String, ByVal Ph1Name As String, ByVal WhClause As String, ByVal TempCode As String) As String
            ' Index map: TabName 0, Photo1 1, Ph1Name 2, WhClause 3, TempCode 4. Photo1 is usually
            ' the largest element in the request.
            Dim results() As Object = Me.Invoke("Club_Caldemex_SetImg", New Object() {TabName, Photo1, Ph1Name, WhClause, TempCode})
            ' The reply string is the only confirmation of the update.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub Club_Caldemex_SetImgAsync(ByVal TabName As String, ByVal Photo1 As String, ByVal Ph1Name As String, ByVal WhClause As String, ByVal TempCode As String)
            ' Forwards with Nothing as userState.
            Me.Club_Caldemex_SetImgAsync(TabName, Photo1, Ph1Name, WhClause, TempCode, Nothing)
        End Sub

        Public Overloads Sub Club_Caldemex_SetImgAsync(ByVal TabName As String, ByVal Photo1 As String, ByVal Ph1Name As String, ByVal WhClause As String, ByVal TempCode As String, ByVal userState As Object)
            If (Me.Club_Caldemex_SetImgOperationCompleted Is Nothing) Then
                Me.Club_Caldemex_SetImgOperationCompleted = AddressOf Me.OnClub_Caldemex_SetImgOperationCompleted
            End If
            ' Photo1 is held by the array until the request has been serialized. Strings are
            ' immutable, so it cannot change in the meantime.
            Me.InvokeAsync("Club_Caldemex_SetImg", New Object() {TabName, Photo1, Ph1Name, WhClause, TempCode}, Me.Club_Caldemex_SetImgOperationCompleted, userState)
        End Sub

        Private Sub OnClub_Caldemex_SetImgOperationCompleted(ByVal arg As Object)
            If (Not (Me.Club_Caldemex_SetImgCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive the service reply, not the image that was sent.
                RaiseEvent Club_Caldemex_SetImgCompleted(Me, New Club_Caldemex_SetImgCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Two-argument form. There is no TabName, unlike Club_Caldemex_GetImg.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/Club_Test_GetImg", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Club_Test_GetImg(ByVal SelectQry As String, ByVal TempCode As String) As String
            ' SelectQry at index 0 and TempCode at index 1.
            Dim results() As Object = Me.Invoke("Club_Test_GetImg", New Object() {SelectQry, TempCode})
            ' Text result, possibly Nothing.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub Club_Test_GetImgAsync(ByVal SelectQry As String, ByVal TempCode As String)
            ' No-state forwarder.
            Me.Club_Test_GetImgAsync(SelectQry, TempCode, Nothing)
        End Sub

        Public Overloads Sub Club_Test_GetImgAsync(ByVal SelectQry As String, ByVal TempCode As String, ByVal userState As Object)
            If (Me.Club_Test_GetImgOperationCompleted Is Nothing) Then
                Me.Club_Test_GetImgOperationCompleted = AddressOf Me.OnClub_Test_GetImgOperationCompleted
            End If
            ' Completes through Club_Test_GetImgCompleted.
            Me.InvokeAsync("Club_Test_GetImg", New Object() {SelectQry, TempCode}, Me.Club_Test_GetImgOperationCompleted, userState)
        End Sub

        Private Sub OnClub_Test_GetImgOperationCompleted(ByVal arg As Object)
            If (Not (Me.Club_Test_GetImgCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The usual forwarding of the four completion values.
                RaiseEvent Club_Test_GetImgCompleted(Me, New Club_Test_GetImgCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same five-argument shape as Club_Caldemex_SetImg, under a different operation name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/Club_Test_SetImg", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Club_Test_SetImg(ByVal TabName As String, ByVal Photo1 As String, ByVal Ph1Name As String, ByVal WhClause As String, ByVal TempCode As String) As String
            ' Same five-slot layout as Club_Caldemex_SetImg. Only the operation name routes it
            ' elsewhere.
            Dim results() As Object = Me.Invoke("Club_Test_SetImg", New Object() {TabName, Photo1, Ph1Name, WhClause, TempCode})
            ' Returned as received.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub Club_Test_SetImgAsync(ByVal TabName As String, ByVal Photo1 As String, ByVal Ph1Name As String, ByVal WhClause As String, ByVal TempCode As String)
            ' Forwards with no state.
            Me.Club_Test_SetImgAsync(TabName, Photo1, Ph1Name, WhClause, TempCode, Nothing)
        End Sub

        Public Overloads Sub Club_Test_SetImgAsync(ByVal TabName As String, ByVal Photo1 As String, ByVal Ph1Name As String, ByVal WhClause As String, ByVal TempCode As String, ByVal userState As Object)
            If (Me.Club_Test_SetImgOperationCompleted Is Nothing) Then
                Me.Club_Test_SetImgOperationCompleted = AddressOf Me.OnClub_Test_SetImgOperationCompleted
            End If
            ' Its own cached callback keeps it apart from the Caldemex image update.
            Me.InvokeAsync("Club_Test_SetImg", New Object() {TabName, Photo1, Ph1Name, WhClause, TempCode}, Me.Club_Test_SetImgOperationCompleted, userState)
        End Sub

        Private Sub OnClub_Test_SetImgOperationCompleted(ByVal arg As Object)
            If (Not (Me.Club_Test_SetImgCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Only Club_Test_SetImgCompleted handlers are notified.
                RaiseEvent Club_Test_SetImgCompleted(Me, New Club_Test_SetImgCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same two-argument shape as Club_Test_GetImg.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIA_ORDER_GetImg", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIA_ORDER_GetImg(ByVal SelectQry As String, ByVal TempCode As String) As String
            ' SelectQry at index 0 and TempCode at index 1, as in Club_Test_GetImg.
            Dim results() As Object = Me.Invoke("JALRIVIA_ORDER_GetImg", New Object() {SelectQry, TempCode})
            ' Returns the service text without changes.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIA_ORDER_GetImgAsync(ByVal SelectQry As String, ByVal TempCode As String)
            ' Forwards with Nothing as userState.
            Me.JALRIVIA_ORDER_GetImgAsync(SelectQry, TempCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIA_ORDER_GetImgAsync(ByVal SelectQry As String, ByVal TempCode As String, ByVal userState As Object)
            If (Me.JALRIVIA_ORDER_GetImgOperationCompleted Is Nothing) Then
                Me.JALRIVIA_ORDER_GetImgOperationCompleted = AddressOf Me.OnJALRIVIA_ORDER_GetImgOperationCompleted
            End If
            ' Completes through JALRIVIA_ORDER_GetImgCompleted.
            Me.InvokeAsync("JALRIVIA_ORDER_GetImg", New Object() {SelectQry, TempCode}, Me.JALRIVIA_ORDER_GetImgOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIA_ORDER_GetImgOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIA_ORDER_GetImgCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply is forwarded unparsed.
                RaiseEvent JALRIVIA_ORDER_GetImgCompleted(Me, New JALRIVIA_ORDER_GetImgCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same five-argument shape as the other SetImg operations. Photo1 again travels as text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIA_ORDER_SetImg", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIA_ORDER_SetImg(ByVal TabName As String, ByVal Photo1 As String, ByVal Ph1Name As String, ByVal WhClause As String, ByVal TempCode As String) As String
            ' TabName, Photo1, Ph1Name, WhClause, TempCode at indexes 0 to 4.
            Dim results() As Object = Me.Invoke("JALRIVIA_ORDER_SetImg", New Object() {TabName, Photo1, Ph1Name, WhClause, TempCode})
            ' The outcome is reported only in this string.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIA_ORDER_SetImgAsync(ByVal TabName As String, ByVal Photo1 As String, ByVal Ph1Name As String, ByVal WhClause As String, ByVal TempCode As String)
            ' No-state forwarder.
            Me.JALRIVIA_ORDER_SetImgAsync(TabName, Photo1, Ph1Name, WhClause, TempCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIA_ORDER_SetImgAsync(ByVal TabName As String, ByVal Photo1 As String, ByVal Ph1Name As String, ByVal WhClause As String, ByVal TempCode As String, ByVal userState As Object)
            If (Me.JALRIVIA_ORDER_SetImgOperationCompleted Is Nothing) Then
                Me.JALRIVIA_ORDER_SetImgOperationCompleted = AddressOf Me.OnJALRIVIA_ORDER_SetImgOperationCompleted
            End If
            ' Uses its own callback, separate from the other SetImg operations.
            Me.InvokeAsync("JALRIVIA_ORDER_SetImg", New Object() {TabName, Photo1, Ph1Name, WhClause, TempCode}, Me.JALRIVIA_ORDER_SetImgOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIA_ORDER_SetImgOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIA_ORDER_SetImgCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers receive the reply for this update only.
                RaiseEvent JALRIVIA_ORDER_SetImgCompleted(Me, New JALRIVIA_ORDER_SetImgCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' ArrParam is a single String, not an array. Any list must be packed into one string by
        ''' the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/TANBasedViewChallan", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TANBasedViewChallan(ByVal Tan As String, ByVal Fdate As String, ByVal Tdate As String, ByVal ArrParam As String, ByVal SCODE As String) As String
            ' Tan, Fdate and Tdate lead in the same order as in DownCSIFile, followed by ArrParam
            ' at index 3 and SCODE at index 4.
            Dim results() As Object = Me.Invoke("TANBasedViewChallan", New Object() {Tan, Fdate, Tdate, ArrParam, SCODE})
            ' The challan data is returned as one string.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub TANBasedViewChallanAsync(ByVal Tan As String, ByVal Fdate As String, ByVal Tdate As String, ByVal ArrParam As String, ByVal SCODE As String)
            ' Forwards with Nothing as userState.
            Me.TANBasedViewChallanAsync(Tan, Fdate, Tdate, ArrParam, SCODE, Nothing)
        End Sub

        Public Overloads Sub TANBasedViewChallanAsync(ByVal Tan As String, ByVal Fdate As String, ByVal Tdate As String, ByVal ArrParam As String, ByVal SCODE As String, ByVal userState As Object)
            If (Me.TANBasedViewChallanOperationCompleted Is Nothing) Then
                Me.TANBasedViewChallanOperationCompleted = AddressOf Me.OnTANBasedViewChallanOperationCompleted
            End If
            ' The five values are captured in a fresh array for this call.
            Me.InvokeAsync("TANBasedViewChallan", New Object() {Tan, Fdate, Tdate, ArrParam, SCODE}, Me.TANBasedViewChallanOperationCompleted, userState)
        End Sub

        Private Sub OnTANBasedViewChallanOperationCompleted(ByVal arg As Object)
            If (Not (Me.TANBasedViewChallanCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completes through TANBasedViewChallanCompleted only.
                RaiseEvent TANBasedViewChallanCompleted(Me, New TANBasedViewChallanCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Three positional strings: Tan, RRN, then SCode.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetRRNReceipt", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetRRNReceipt(ByVal Tan As String, ByVal RRN As String, ByVal SCode As String) As String
            ' Index map: Tan 0, RRN 1, SCode 2.
            Dim results() As Object = Me.Invoke("JALRIVIAGetRRNReceipt", New Object() {Tan, RRN, SCode})
            ' Returned unparsed and possibly Nothing.
            Return CType(results(0),String)
        End Function

        Public Overloads Sub JALRIVIAGetRRNReceiptAsync(ByVal Tan As String, ByVal RRN As String, ByVal SCode As String)
            ' No-state forwarder.
            Me.JALRIVIAGetRRNReceiptAsync(Tan, RRN, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetRRNReceiptAsync(ByVal Tan As String, ByVal RRN As String, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetRRNReceiptOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetRRNReceiptOperationCompleted = AddressOf Me.OnJALRIVIAGetRRNReceiptOperationCompleted
            End If
            ' Each receipt request gets its own array and runs independently.
            Me.InvokeAsync("JALRIVIAGetRRNReceipt", New Object() {Tan, RRN, SCode}, Me.JALRIVIAGetRRNReceiptOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetRRNReceiptOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetRRNReceiptCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The receipt text reaches the handler inside Results.
                RaiseEvent JALRIVIAGetRRNReceiptCompleted(Me, New JALRIVIAGetRRNReceiptCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same parameters as JALRIVIAGetZALVERIXForm_Pdf. The result is also a base64-decoded byte
        ''' array that may be Nothing.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("lanlefen.in/JALRIVIAGetZALVERIX_XML", RequestNamespace:="lanlefen.in", ResponseNamespace:="lanlefen.in", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function JALRIVIAGetZALVERIX_XML(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal assYear As String, ByVal Fbool As Byte, ByVal SCode As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Same seven-slot array as JALRIVIAGetZALVERIXForm_Pdf, with the Byte Fbool at index
            ' 5. Only the operation name differs.
            Dim results() As Object = Me.Invoke("JALRIVIAGetZALVERIX_XML", New Object() {userId, Pwd, DOB, AckNo, assYear, Fbool, SCode})
            ' A direct cast to Byte(). A Nothing reply passes through as Nothing.
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub JALRIVIAGetZALVERIX_XMLAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal assYear As String, ByVal Fbool As Byte, ByVal SCode As String)
            ' Forwards with no state. Fbool is subject to the same 0 to 255 range as in the
            ' Form_Pdf operation.
            Me.JALRIVIAGetZALVERIX_XMLAsync(userId, Pwd, DOB, AckNo, assYear, Fbool, SCode, Nothing)
        End Sub

        Public Overloads Sub JALRIVIAGetZALVERIX_XMLAsync(ByVal userId As String, ByVal Pwd As String, ByVal DOB As String, ByVal AckNo As String, ByVal assYear As String, ByVal Fbool As Byte, ByVal SCode As String, ByVal userState As Object)
            If (Me.JALRIVIAGetZALVERIX_XMLOperationCompleted Is Nothing) Then
                Me.JALRIVIAGetZALVERIX_XMLOperationCompleted = AddressOf Me.OnJALRIVIAGetZALVERIX_XMLOperationCompleted
            End If
            ' Completes through its own callback. The Form_Pdf and XML downloads never raise each
            ' other's events.
            Me.InvokeAsync("JALRIVIAGetZALVERIX_XML", New Object() {userId, Pwd, DOB, AckNo, assYear, Fbool, SCode}, Me.JALRIVIAGetZALVERIX_XMLOperationCompleted, userState)
        End Sub

        Private Sub OnJALRIVIAGetZALVERIX_XMLOperationCompleted(ByVal arg As Object)
            If (Not (Me.JALRIVIAGetZALVERIX_XMLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The decoded bytes travel in Results, and a fault arrives as Error instead.
                RaiseEvent JALRIVIAGetZALVERIX_XMLCompleted(Me, New JALRIVIAGetZALVERIX_XMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Cancels the pending async call started with this userState. Its Completed event still
        ''' fires, with Cancelled set, if a handler is attached.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Calls already finished are unaffected. For a blocking call in progress, cancelling
            ' by user state has no effect.
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Returns True only for localhost on a port of 1024 or above. That is the only case where
        ''' the constructor turns on Windows default credentials by itself.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal serviceUrl As String) As Boolean
            ' Nothing or String.Empty returns False before any parsing, so an unset URL never
            ' counts as local.
            If ((serviceUrl Is Nothing)  _
                        OrElse (serviceUrl Is String.Empty)) Then
                ' An empty or missing URL counts as remote. That is why the constructor's first
                ' Url assignment never trips the credential switch in the setter.
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw UriFormatException. That
            ' exception propagates out of the class constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(serviceUrl)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' Matching is case-insensitive on the host name only. Scheme and path play no
                ' part.
                Return true
            End If
            ' Reached for any other host, or for localhost on a port below 1024. Callers treat
            ' False as a remote endpoint.
            Return false
        End Function
    End Class

End Namespace
