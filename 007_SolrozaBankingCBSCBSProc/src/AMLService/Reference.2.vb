' Carries the outcome of asynchronous web-service calls back to the code that started them, across
' two service namespaces. Each completed-event-args class is built with the call's raw result
' array, its error, its cancellation flag and the caller's user state, and exposes the first array
' element as a string through Result. The delegates fix the handler signature that subscribers to
' each operation's completed event must match. A handler should check Error and Cancelled before
' reading Result, because reading Result re-raises any failure.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AMLService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateCustomerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw values returned by the call. Only index 0 is read, so an empty array makes Result
        ''' throw IndexOutOfRangeException even when the call succeeded.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend keeps construction inside this assembly. The base constructor stores the
        ''' exception, flag and state as Error, Cancelled and UserState, which
        ''' RaiseExceptionIfNecessary consults later.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws InvalidOperationException when Cancelled is True, or a
                ' TargetInvocationException wrapping Error when the call failed, so a failed call
                ' never hands back a result.
                Me.RaiseExceptionIfNecessary
                ' CType on a Nothing element returns Nothing, so an empty reply reaches the caller
                ' as a Nothing string rather than an exception.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateAccountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the same single-element result layout as the customer-update class, and the same
        ''' empty-array hazard applies.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' The guard must come before indexing: a failed call may supply a results array
                ' that cannot be relied on, and the guard stops the read first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RejectTransactionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Only the first element of this array is ever surfaced. Any further values the call
        ''' returns stay unreachable through this class.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Cancellation is checked before Error by the base guard, so a cancelled call that
                ' also recorded an error reports InvalidOperationException.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LockeroperationCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Shared by no other instance. Each completion gets its own array reference from the
        ''' constructor.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Reading Result from a handler without first testing Error propagates the wrapped
                ' service exception out of that handler.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Subscribers receive the sender and that operation's completed-event args. The args type
    ''' differs per operation, so one handler method cannot serve two events unless its parameter
    ''' types match both.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub CheckCustStatusCompletedEventHandler(ByVal sender As Object, ByVal e As CheckCustStatusCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub CheckNameCompletedEventHandler(ByVal sender As Object, ByVal e As CheckNameCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub CreateAccountCompletedEventHandler(ByVal sender As Object, ByVal e As CreateAccountCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub CreateCustomerCompletedEventHandler(ByVal sender As Object, ByVal e As CreateCustomerCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GenerateTransactionCompletedEventHandler(ByVal sender As Object, ByVal e As GenerateTransactionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub LockeroperationCompletedEventHandler(ByVal sender As Object, ByVal e As LockeroperationCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub RejectTransactionCompletedEventHandler(ByVal sender As Object, ByVal e As RejectTransactionCompletedEventArgs)
    
    ''' <summary>
    ''' As with the other handler shapes here, the e parameter is the only channel for the reply,
    ''' the error and the user state passed when the call started.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub SuspiciousTransactionCompletedEventHandler(ByVal sender As Object, ByVal e As SuspiciousTransactionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub UpdateAccountCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateAccountCompletedEventArgs)
    
    ''' <summary>
    ''' Pairs with UpdateCustomerCompletedEventArgs above, whose Result yields the customer-update
    ''' reply string.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub UpdateCustomerCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateCustomerCompletedEventArgs)
    
End Namespace

Namespace alertws
    
    ''' <summary>
    ''' Handler shape for the alert service's generation call. It follows the same sender-plus-args
    ''' pattern as the handlers in the AMLService namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub AlertGenerationCompletedEventHandler(ByVal sender As Object, ByVal e As AlertGenerationCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GenerateAlertTypeCompletedEventHandler(ByVal sender As Object, ByVal e As GenerateAlertTypeCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetEmailAttachmentCompletedEventHandler(ByVal sender As Object, ByVal e As GetEmailAttachmentCompletedEventArgs)
    
    ''' <summary>
    ''' Handlers for this call receive GetPopupMessagesCompletedEventArgs. As elsewhere, check Error
    ''' and Cancelled before reading any result from it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetPopupMessagesCompletedEventHandler(ByVal sender As Object, ByVal e As GetPopupMessagesCompletedEventArgs)
    
End Namespace
