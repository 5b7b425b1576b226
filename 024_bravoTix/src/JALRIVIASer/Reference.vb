' These are the completion delegates and event-argument classes for asynchronous SOAP calls. Each
' call has a pair: a handler delegate with the usual sender-and-args signature, and an args class
' that stores the call's raw results array next to the error, cancellation flag and user state
' kept by AsyncCompletedEventArgs. The typed Result property is how a handler reads the returned
' value. It must check the outcome before it casts the first array element to String or Byte().
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace JALRIVIASer
    
    ''' <summary>
    ''' Handlers get the args object below and should check e.Error or e.Cancelled before they read
    ''' e.Result, because reading Result after a failed or cancelled call throws.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub DownCSIFileCompletedEventHandler(ByVal sender As Object, ByVal e As DownCSIFileCompletedEventArgs)
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members, and DesignerCategory "code"
    ''' stops the designer from treating the class as a visual component.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DownCSIFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The array holds the decoded return values of the call, and only index 0 is ever read.
        ''' The constructor keeps a reference to the caller's array and does not copy it.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The constructor is Friend, so only code in the same assembly can build these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor stores these three values, which handlers then read through its
            ' public Error, Cancelled and UserState properties.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' The check must come before the cast. If Error is set it throws a
                ' TargetInvocationException that wraps that error, and if Cancelled is true it
                ' throws an InvalidOperationException. So a failed call never yields a half-formed
                ' value.
                Me.RaiseExceptionIfNecessary
                ' An empty array throws IndexOutOfRangeException and a Nothing array throws
                ' NullReferenceException. A Nothing element comes back as Nothing, and a boxed
                ' number is converted to its text form by the VB runtime conversion.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This has the same contract as the DownCSIFile delegate. Only the args type differs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ChkITaxLoginCompletedEventHandler(ByVal sender As Object, ByVal e As ChkITaxLoginCompletedEventArgs)
    
    ''' <summary>
    ''' This class is identical to DownCSIFileCompletedEventArgs, with text read from index 0 of the
    ''' results.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ChkITaxLoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Error, cancellation and user state go to the base class, and results stays private to
        ''' this class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' A login check that failed on the transport side throws here rather than
                ' returning a string.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This delegate is raised for the binary JALRIVIAGet26AS download.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub JALRIVIAGet26ASCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGet26ASCompletedEventArgs)
    
    ''' <summary>
    ''' Same shape as the other completion args, but Result is a byte array for the JALRIVIAGet26AS
    ''' download.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIAGet26ASCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The array must hold a Byte() at index 0 for Result to succeed.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                ' Failure and cancellation are checked first, in the same way as for the string
                ' results.
                Me.RaiseExceptionIfNecessary
                ' The Byte() cast does no content conversion. A Nothing element returns Nothing,
                ' and any element that is not a byte array throws InvalidCastException.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This delegate is raised for the binary JALRIVIAGetITRV download.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub JALRIVIAGetITRVCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetITRVCompletedEventArgs)
    
    ''' <summary>
    ''' Same shape, with a byte array Result for the JALRIVIAGetITRV download.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIAGetITRVCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The stored array is read only through Result, so its index 0 must be a Byte() or
        ''' Nothing.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Also binary, and the same Nothing rule applies as for the JALRIVIAGet26AS result.
        ''' </summary>
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' This is a direct array cast like the JALRIVIAGet26AS one, with no copy of the
                ' bytes.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This delegate is raised when the JALRIVIAGetACK call finishes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub JALRIVIAGetACKCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetACKCompletedEventArgs)
    
    ''' <summary>
    ''' Same shape, with the JALRIVIAGetACK reply returned as text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIAGetACKCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Reading Result on a cancelled call throws, even if results was filled.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This delegate is raised when the JALRIVIAGetRefundStatus call finishes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub JALRIVIAGetRefundStatusCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetRefundStatusCompletedEventArgs)
    
    ''' <summary>
    ''' Same shape, with the JALRIVIAGetRefundStatus reply returned as text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIAGetRefundStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' If the call failed, the exception surfaces here, wrapped as a
                ' TargetInvocationException whose inner exception is the original error.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This delegate is raised when the JALRIVIAGetReturns call finishes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub JALRIVIAGetReturnsCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetReturnsCompletedEventArgs)
    
    ''' <summary>
    ''' Same shape, with the JALRIVIAGetReturns reply returned as text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIAGetReturnsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' As for every string result in this set, the outcome is checked before results is
                ' touched.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This delegate is raised when the JALRIVIAGetCAList call finishes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub JALRIVIAGetCAListCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetCAListCompletedEventArgs)
    
    ''' <summary>
    ''' Same shape, with the JALRIVIAGetCAList reply returned as text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIAGetCAListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' The list reply arrives as one string at index 0, and any further parsing is left
                ' to the handler.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This delegate is raised when the JALRIVIAGetCAClientList call finishes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub JALRIVIAGetCAClientListCompletedEventHandler(ByVal sender As Object, ByVal e As JALRIVIAGetCAClientListCompletedEventArgs)
    
    ''' <summary>
    ''' Same shape, with the JALRIVIAGetCAClientList reply returned as text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class JALRIVIAGetCAClientListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' The handler gets the text only after the error and cancellation checks pass.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This delegate is raised when the SendEMail call finishes. Its handler gets a string reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub SendEMailCompletedEventHandler(ByVal sender As Object, ByVal e As SendEMailCompletedEventArgs)
    
    ''' <summary>
    ''' This class is identical to the other string-result args and differs only by type name, so
    ''' handlers stay strongly typed per call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SendEMailCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The results array is stored as given. No check is made that it holds any element.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' A cancelled or failed send throws here, so handlers that only log completion
                ' should check e.Error rather than reading Result.
                Me.RaiseExceptionIfNecessary
                ' Index 0 is cast to String through the VB runtime conversion, and Nothing passes
                ' through unchanged.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
