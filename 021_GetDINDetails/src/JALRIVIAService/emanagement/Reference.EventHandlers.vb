' Carries the outcome of asynchronous web service calls to the code that handles their completion
' events. Each CompletedEventArgs class is built from the array of response values plus the error,
' cancellation flag and caller state. It hands the last three to AsyncCompletedEventArgs and
' exposes the first response value as a typed Result. Reading Result checks for an error or
' cancellation before it touches the array, so a handler should look at Error and Cancelled first.
' Each delegate pairs a sender with one args type, so a handler is wired to exactly one
' operation's completion event. The args classes here return a String, except
' JALRIVIAGetZALVERIX_XMLCompletedEventArgs, which returns a Byte array.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace JALRIVIAService.emanagement
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members rather than into them.
    ''' DesignerCategory("code") makes Visual Studio open the class in the code editor instead of a
    ''' component designer. Handlers attached through
    ''' Club_Caldemex_Booking_SyncCompletedEventHandler receive an instance of this class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Club_Caldemex_Booking_SyncCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response values of the finished call; within this class only index 0 is ever read, and
        ''' only through Result.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly can build the arguments. A handler receives them
        ''' already filled in, and because the field is private with no setter it cannot replace the
        ''' results.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps the error, cancellation flag and user state, which back the
            ' Error, Cancelled and UserState properties and the check made in Result.
            MyBase.New(exception, cancelled, userState)
            ' Arrays are reference types, so this keeps the caller's array itself rather than a
            ' copy; a later write to that array by the caller would change what Result returns.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Runs before the array is touched. A stored Error is re-thrown wrapped in a
                ' TargetInvocationException, and a cancelled call raises
                ' InvalidOperationException, so a failed call never reaches the indexing below.
                Me.RaiseExceptionIfNecessary
                ' With Option Strict Off, CType from Object to String converts at run time. For
                ' results = {"OK"} this returns "OK"; a Nothing element returns Nothing, and an
                ' empty array throws IndexOutOfRangeException.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Club_Caldemex_SetImgCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same layout as Club_Caldemex_Booking_SyncCompletedEventArgs: the response values, of
        ''' which only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' exception and cancelled decide whether Result throws. userState is handed back
        ''' unchanged, so a caller that started several calls can tell which one finished.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Nothing here validates the three status values, so a non-Nothing exception passed
            ' with cancelled False still makes Result throw.
            MyBase.New(exception, cancelled, userState)
            ' The array's length is not checked here, so a short or empty array fails only later,
            ' when Result is read.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' If both an error and cancellation were passed, the error is the one re-thrown,
                ' because the base check tests Error before Cancelled.
                Me.RaiseExceptionIfNecessary
                ' For results = {"saved", 5}, Result returns "saved" and index 1 is ignored.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Club_Test_GetImgCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Values returned by the Club_Test_GetImg call, handed over by the code that raises the
        ''' completion event; index 0 carries the result.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Handlers attached through Club_Test_GetImgCompletedEventHandler receive an instance of
        ''' this class, but no code outside this assembly can create one.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Passing Nothing for exception and False for cancelled marks a successful call, which
            ' is the one case in which Result returns a value.
            MyBase.New(exception, cancelled, userState)
            ' From here on the array is reachable only through Result.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' A handler that reads Result without first checking Error or Cancelled gets the
                ' exception here instead of a value.
                Me.RaiseExceptionIfNecessary
                ' A non-String element is converted at run time under Option Strict Off; for
                ' example, the Integer 42 comes back as "42".
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Club_Test_SetImgCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response values of Club_Test_SetImg. The array may hold more than one element, but only
        ''' the first is exposed.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The exception, cancellation flag and state are fixed once this constructor runs, because
        ''' the base class exposes them read-only.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Cancelled True with exception Nothing still makes every later read of Result throw.
            MyBase.New(exception, cancelled, userState)
            ' No copy is made, and no length or type check is done until Result is read.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' The check is repeated on every read, so a failed call throws each time Result is
                ' accessed, not only the first time.
                Me.RaiseExceptionIfNecessary
                ' An element of Nothing yields Nothing. If results itself is Nothing, a
                ' NullReferenceException is raised here instead.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIA_ORDER_GetImgCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response values for JALRIVIA_ORDER_GetImg. Only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Stores its arguments and does no other work; all checking waits until Result is read.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The exception given here is the one later wrapped and re-thrown by Result, not
            ' thrown at construction.
            MyBase.New(exception, cancelled, userState)
            ' Index 0 of this array becomes the String returned by Result.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' The guard comes first and the read second; reversing them would index into
                ' results even for a failed or cancelled call.
                Me.RaiseExceptionIfNecessary
                ' Run-time conversion also covers other simple types; for example, a Boolean True
                ' at index 0 comes back as "True".
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIA_ORDER_SetImgCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response values for JALRIVIA_ORDER_SetImg, with the String result at index 0.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Built by code in this assembly when the JALRIVIA_ORDER_SetImg call finishes, then passed
        ''' to JALRIVIA_ORDER_SetImgCompletedEventHandler.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' UserState lets a handler tell which of several outstanding SetImg calls this result
            ' belongs to.
            MyBase.New(exception, cancelled, userState)
            ' The stored array is shared with whoever built these arguments.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' On success this does nothing; on failure it throws before any conversion is
                ' tried.
                Me.RaiseExceptionIfNecessary
                ' For results = {"done"}, Result returns "done" on every read, because the array
                ' is read afresh each time.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TANBasedViewChallanCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Values returned by TANBasedViewChallan; only index 0 is read, through Result.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Same four-argument form as every args class in this namespace, so code that completes
        ''' any of these calls can build them the same way.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Hands error, cancellation and state to the base class, which owns them from here on.
            MyBase.New(exception, cancelled, userState)
            ' Kept as given, with no copy and no check.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' An error or cancellation reported by the finished call surfaces here as an
                ' exception.
                Me.RaiseExceptionIfNecessary
                ' For results = {"ABC123"}, Result returns "ABC123"; an empty array throws
                ' IndexOutOfRangeException.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIAGetRRNReceiptCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response values for JALRIVIAGetRRNReceipt, with the String result at index 0.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Built once for each completed JALRIVIAGetRRNReceipt call and handed to
        ''' JALRIVIAGetRRNReceiptCompletedEventHandler.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The three status values go to the base class, which exposes them as Error, Cancelled
            ' and UserState.
            MyBase.New(exception, cancelled, userState)
            ' Result depends on this assignment; without it the field stays Nothing and every read
            ' of Result would throw NullReferenceException.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' The guard keeps a failed call from returning a stale or missing value.
                Me.RaiseExceptionIfNecessary
                ' Converts the first element to String at run time; a Nothing element gives
                ' Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIAGetZALVERIX_XMLCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Response values for JALRIVIAGetZALVERIX_XML. Element 0 holds the bytes, unlike the String
        ''' results of the other classes.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Same construction as the String-returning classes; only the Result type differs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' A cancelled call or a stored exception makes Result throw before the bytes are read.
            MyBase.New(exception, cancelled, userState)
            ' The reference is kept, so the byte array that Result later returns is the caller's
            ' array and not a copy.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                ' Same guard as the String classes: the error is tested first, then cancellation.
                Me.RaiseExceptionIfNecessary
                ' Unlike the String classes, this performs a cast with no conversion. A 3-byte
                ' array at index 0 comes back as that same 3-byte array, Nothing gives Nothing,
                ' and a String or any other type throws InvalidCastException.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub CPE_DetailsCompletedEventHandler(ByVal sender As Object, ByVal e As CPE_DetailsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub Club_Caldemex_Booking_SyncCompletedEventHandler(ByVal sender As Object, ByVal e As Club_Caldemex_Booking_SyncCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub Club_Caldemex_GetImgCompletedEventHandler(ByVal sender As Object, ByVal e As Club_Caldemex_GetImgCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub Club_Caldemex_SetImgCompletedEventHandler(ByVal sender As Object, ByVal e As Club_Caldemex_SetImgCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub Club_Caldemex_SyncCompletedEventHandler(ByVal sender As Object, ByVal e As Club_Caldemex_SyncCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub Club_Test_GetImgCompletedEventHandler(ByVal sender As Object, ByVal e As Club_Test_GetImgCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub Club_Test_SetImgCompletedEventHandler(ByVal sender As Object, ByVal e As Club_Test_SetImgCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub DownCSIFileCompletedEventHandler(ByVal sender As Object, ByVal e As DownCSIFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub EmgmtReminderCompletedEventHandler(ByVal sender As Object, ByVal e As EmgmtReminderCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetCINCompletedEventHandler(ByVal sender As Object, ByVal e As GetCINCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetChatoriumCompletedEventHandler(ByVal sender As Object, ByVal e As GetChatoriumCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetExchangeRatesCompletedEventHandler(ByVal sender As Object, ByVal e As GetExchangeRatesCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetGpsLoc_DistCompletedEventHandler(ByVal sender As Object, ByVal e As GetGpsLoc_DistCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetLMEDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetLMEDataCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetLMEDataNewCompletedEventHandler(ByVal sender As Object, ByVal e As GetLMEDataNewCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetMCXDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetMCXDataCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetJALRIVIAElectCompletedEventHandler(ByVal sender As Object, ByVal e As GetJALRIVIAElectCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetJALRIVIAElectDOBListCompletedEventHandler(ByVal sender As Object, ByVal e As GetJALRIVIAElectDOBListCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetJALRIVIAElectSearchCompletedEventHandler(ByVal sender As Object, ByVal e As GetJALRIVIAElectSearchCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetStockSearchCompletedEventHandler(ByVal sender As Object, ByVal e As GetStockSearchCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub GetWMsgKeyDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetWMsgKeyDataCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub Get_App_PlayStore_VersionCompletedEventHandler(ByVal sender As Object, ByVal e As Get_App_PlayStore_VersionCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIADisEngageCACompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIADisEngageCACompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGet26ASViewCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGet26ASViewCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetACKCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetACKCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetACK_NewCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetACK_NewCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetCAClientListCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetCAClientListCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetCAListCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetCAListCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetCINMasterDataWithOutCaptchaCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetCINMasterDataWithOutCaptchaCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetCompanyMasterDataCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetCompanyMasterDataCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetDirectorMasterDataCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetDirectorMasterDataCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetZALVERIXForm_PdfCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetZALVERIXForm_PdfCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetITRVCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetITRVCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetITRVReceiptCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetITRVReceiptCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetITRVReceipt_NewCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetITRVReceipt_NewCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetITRVShowReceiptCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetITRVShowReceiptCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetITRVShowReceipt_NewCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetITRVShowReceipt_NewCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetITRV_NewCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetITRV_NewCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetZALVERIX_XMLCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetZALVERIX_XMLCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetITaxProfileCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetITaxProfileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetRRNReceiptCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetRRNReceiptCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetRefundStatusCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetRefundStatusCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIAGetReturnsCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetReturnsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub MDAMControlCompletedEventHandler(ByVal sender As Object, ByVal e As MDAMControlCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIA_ORDER_GetImgCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIA_ORDER_GetImgCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub JALRIVIA_ORDER_SetImgCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIA_ORDER_SetImgCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub SendBulkEMailCompletedEventHandler(ByVal sender As Object, ByVal e As SendBulkEMailCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub SendEMailCompletedEventHandler(ByVal sender As Object, ByVal e As SendEMailCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub TANBasedViewChallanCompletedEventHandler(ByVal sender As Object, ByVal e As TANBasedViewChallanCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub Upload_Video_withCompletedEventHandler(ByVal sender As Object, ByVal e As Upload_Video_withCompletedEventArgs)
    
End Namespace
