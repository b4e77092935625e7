Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

' The delegates and event-argument classes that complete the pmsDcrService proxy in
' pmsDcrService.vb, in the form the proxy generator gives them.
Namespace org.telsavia
    
    ''' <summary>
    ''' Pairs completion delegates with event-argument classes for the asynchronous calls of the
    ''' pmsDcrService proxy. Each handler receives the sender and either AsyncCompletedEventArgs or
    ''' a subclass of it when the call yields a value. A subclass is built by its Friend constructor
    ''' from an object array of results plus the error, cancelled flag and user state, which go to
    ''' the base class. Its Result property first calls RaiseExceptionIfNecessary, so a failed call
    ''' throws a TargetInvocationException wrapping the error and a cancelled one throws
    ''' InvalidOperationException. Only after that does it return element 0 of the array, converted
    ''' with CType. Delegates such as mpCreateUserLogCompletedEventHandler take the base class
    ''' directly and carry no result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub HelloWorldCompletedEventHandler(ByVal sender As Object, ByVal e As HelloWorldCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for the HelloWorld completion, adding a String Result to the Error, Cancelled and
    ''' UserState members inherited from AsyncCompletedEventArgs. DebuggerStepThrough makes the
    ''' debugger step over its members, and DesignerCategory("code") has the designer open it as
    ''' code rather than as a design surface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HelloWorldCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the array passed in, not a copy of it, so writing to that array after construction
        ''' changes what Result returns; only element 0 is ever read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in the same assembly can build these arguments; exception,
        ''' cancelled and userState become the Error, Cancelled and UserState the handler sees.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' In VB the base constructor call must be the first statement, which is why the field
            ' is assigned only after it.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Runs before the array is read: a non-Nothing Error is thrown wrapped in a
                ' TargetInvocationException with the error as InnerException, and otherwise
                ' Cancelled = True throws InvalidOperationException, so a failed or cancelled call
                ' never reaches the indexing below.
                Me.RaiseExceptionIfNecessary
                ' Worked example: results {"Hi"} gives "Hi"; with Option Strict Off a boxed
                ' Integer 5 in slot 0 comes back as "5", a Nothing slot as Nothing, an empty array
                ' throws IndexOutOfRangeException and a Nothing array NullReferenceException.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handlers receive asWSCheckServicesCompletedEventArgs already typed, so they read e.Result
    ''' without casting down from AsyncCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub asWSCheckServicesCompletedEventHandler(ByVal sender As Object, ByVal e As asWSCheckServicesCompletedEventArgs)
    
    ''' <summary>
    ''' Built and read exactly as HelloWorldCompletedEventArgs: the array and base state go in
    ''' through the constructor, and Result checks for error or cancellation before returning slot 0
    ''' as a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class asWSCheckServicesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Elements after index 0, if any, are kept in the array but no member of this class
        ''' exposes them.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' No check is made on the array here, so a Nothing or empty array is accepted and
            ' fails only later, when Result reads it on a call that neither failed nor was
            ' cancelled.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Because a cancelled call throws InvalidOperationException here, a handler that
                ' wants to ignore cancellation quietly has to test e.Cancelled before reading
                ' Result.
                Me.RaiseExceptionIfNecessary
                ' A String in slot 0 passes through unchanged; another type goes through the
                ' late-bound conversion allowed by Option Strict Off, and a value with no String
                ' conversion throws InvalidCastException.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' sender is typed only as Object; the second argument carries the mpPerformOperatorLogin
    ''' outcome.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpPerformOperatorLoginCompletedEventHandler(ByVal sender As Object, ByVal e As mpPerformOperatorLoginCompletedEventArgs)
    
    ''' <summary>
    ''' Carries the single String outcome of the mpPerformOperatorLogin call together with the base
    ''' error, cancellation and user-state data.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpPerformOperatorLoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' userState is handed to the base class untouched, so a handler can tell which started
        ''' call this completion belongs to by reading e.UserState; it is Nothing when Nothing was
        ''' passed.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Error is checked ahead of Cancelled, so when both are set the
                ' TargetInvocationException is the one raised.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The mpVerifyandSendSms_Old delegate and argument class below differ from the other
    ''' mpVerifyandSendSms variants in this file only by name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpVerifyandSendSms_OldCompletedEventHandler(ByVal sender As Object, ByVal e As mpVerifyandSendSms_OldCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpVerifyandSendSms_OldCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Stored as a reference to the caller's array; Result indexes it afresh on each read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' The check repeats on every read, so for a failed call each access to Result
                ' throws again, not only the first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Delegate for the mpSendSMS completion; its handler gets the typed argument class declared
    ''' next.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpSendSMSCompletedEventHandler(ByVal sender As Object, ByVal e As mpSendSMSCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpSendSMS, exposing the String at slot 0 of its results array once the call
    ''' is known to have succeeded.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpSendSMSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' After this line the object is complete; nothing else in the class writes the field,
            ' so Result depends only on this array and the base state.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Each read converts slot 0 again and no converted value is cached, so two reads
                ' of a String element return the same reference.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler type for mpReadValidSMSGatewayLink; the handler's e parameter is the class declared
    ''' next, not the base type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpReadValidSMSGatewayLinkCompletedEventHandler(ByVal sender As Object, ByVal e As mpReadValidSMSGatewayLinkCompletedEventArgs)
    
    ''' <summary>
    ''' Wraps the completion data of mpReadValidSMSGatewayLink in the same array-plus-base-state
    ''' form as the classes above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpReadValidSMSGatewayLinkCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Read-only with no setter, so once constructed the value can change only through the
        ''' array passed to the constructor.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpReturnLoginDetailCompletedEventHandler(ByVal sender As Object, ByVal e As mpReturnLoginDetailCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for the mpReturnLoginDetail completion; its Result follows the same
    ''' check-then-convert order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpReturnLoginDetailCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' A successful call whose slot 0 is Nothing yields Nothing here rather than an
                ' empty String, so calling a member such as Length on the result throws
                ' NullReferenceException.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This type and the _200317 and _210317 types below share one shape with the _Old and
    ''' unsuffixed ones; only the type names tie each handler to its own event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpVerifyandSendSms_190317CompletedEventHandler(ByVal sender As Object, ByVal e As mpVerifyandSendSms_190317CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpVerifyandSendSms_190317CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same single-slot rule as the other classes: only results(0) is exposed.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' An exception raised here carries the error passed to the constructor as its
                ' InnerException, so code logging it has to unwrap it to see that error.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpVerifyandSendSms_200317CompletedEventHandler(ByVal sender As Object, ByVal e As mpVerifyandSendSms_200317CompletedEventArgs)
    
    ''' <summary>
    ''' Argument class for the _200317 variant, identical in behaviour to the _190317 one above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpVerifyandSendSms_200317CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Cancelled and the exception are fixed here for the life of the object; the base
            ' class exposes them read-only.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpVerifyandSendSms_210317CompletedEventHandler(ByVal sender As Object, ByVal e As mpVerifyandSendSms_210317CompletedEventArgs)
    
    ''' <summary>
    ''' Argument class for the _210317 variant; Result throws for a failed or cancelled call and
    ''' otherwise returns slot 0 as a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpVerifyandSendSms_210317CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Worked example: results {"", "x"} returns "" and leaves "x" unread.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The unsuffixed mpVerifyandSendSms delegate, taking its own argument class rather than
    ''' sharing one with the numbered variants.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpVerifyandSendSmsCompletedEventHandler(ByVal sender As Object, ByVal e As mpVerifyandSendSmsCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpVerifyandSendSmsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Reading Result is the only way this class surfaces an error; a handler that
                ' reads only UserState sees no exception even for a failed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpConvUnicodeStringCompletedEventHandler(ByVal sender As Object, ByVal e As mpConvUnicodeStringCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpConvUnicodeString; the String returned is whatever object sat at slot 0,
    ''' converted, with no further processing in this class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpConvUnicodeStringCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' CType here is a conversion, not only a cast: under Option Strict Off a Boolean
                ' True in slot 0 comes back as "True".
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' mpCreateUserLog has no result type: its handler gets the plain AsyncCompletedEventArgs, with
    ''' only Error, Cancelled and UserState to inspect.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpCreateUserLogCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpReturnOpSmsDetailCompletedEventHandler(ByVal sender As Object, ByVal e As mpReturnOpSmsDetailCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for the mpReturnOpSmsDetail completion, exposing slot 0 as a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpReturnOpSmsDetailCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The arguments after the results array follow the base constructor's order: exception,
        ''' then cancelled, then userState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' This delegate and the next four take the plain AsyncCompletedEventArgs, so none of those
    ''' completions carries a return value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpCreateSMSHistoryCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpCreateSMSHistoryAllCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' With no Result accessor nothing throws on the handler's behalf, so an error in e.Error
    ''' passes unnoticed unless the handler reads it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub asSaveSMSHistoryCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub asSaveSMSHistory_oldCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Last of the result-less delegates in this run; the mpReturnTableDetailsColWise types that
    ''' follow return to the typed pattern.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpSaveSMSHistoryCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpReturnTableDetailsColWiseCompletedEventHandler(ByVal sender As Object, ByVal e As mpReturnTableDetailsColWiseCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpReturnTableDetailsColWise; its String Result is slot 0 of the results array
    ''' after the error and cancellation check.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpReturnTableDetailsColWiseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' A handler may read Result any number of times; with an unchanged array every
                ' successful read returns the same value.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler type for mpOpActiveStatus, taking its own argument class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpOpActiveStatusCompletedEventHandler(ByVal sender As Object, ByVal e As mpOpActiveStatusCompletedEventArgs)
    
    ''' <summary>
    ''' Argument class for the mpOpActiveStatus completion, with the same construction and Result
    ''' rules as the others.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpOpActiveStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Nothing here limits the array's length; a single element is all that Result needs.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpReturnLicDetailsCompletedEventHandler(ByVal sender As Object, ByVal e As mpReturnLicDetailsCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpReturnLicDetails; like its neighbours it keeps the whole results array but
    ''' reveals only the first element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpReturnLicDetailsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Only the base class keeps the exception; this class stores nothing but the array.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpUploadClientDetailsCompletedEventHandler(ByVal sender As Object, ByVal e As mpUploadClientDetailsCompletedEventArgs)
    
    ''' <summary>
    ''' Argument class for mpUploadClientDetails; Result is unavailable, by exception, whenever
    ''' Error is set or Cancelled is True.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpUploadClientDetailsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Built like the other argument classes: results into the field, the rest into
        ''' AsyncCompletedEventArgs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler type for mpUploadClientCollection, paired with the argument class below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpUploadClientCollectionCompletedEventHandler(ByVal sender As Object, ByVal e As mpUploadClientCollectionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpUploadClientCollectionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The array is neither copied nor checked, so its contents at the time Result is read
        ''' decide the value.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpUploadDCRCompletedEventHandler(ByVal sender As Object, ByVal e As mpUploadDCRCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpUploadDCR; a handler has to check e.Error or catch around Result, since
    ''' reading it for a failed call throws.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpUploadDCRCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpUploadFileCompletedEventHandler(ByVal sender As Object, ByVal e As mpUploadFileCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpUploadFile, built and read like the other String-result classes here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpUploadFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' As elsewhere, only results(0) is exposed; other elements stay hidden in this field.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Delegate for mpSaveOTPInfo, whose argument class below is the one in this file with an
    ''' Object Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpSaveOTPInfoCompletedEventHandler(ByVal sender As Object, ByVal e As mpSaveOTPInfoCompletedEventArgs)
    
    ''' <summary>
    ''' Carries the mpSaveOTPInfo outcome; unlike the other argument classes in this file, its
    ''' Result is typed Object rather than String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpSaveOTPInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Typed Object, so the caller gets slot 0 as stored and must cast it to the type it
        ''' expects.
        ''' </summary>
        Public ReadOnly Property Result() As Object
            Get
                ' The error and cancellation check applies here too, even though no String
                ' conversion follows.
                Me.RaiseExceptionIfNecessary
                ' CType to Object converts nothing: a value type in slot 0 comes back boxed, a
                ' String as the same String, and Nothing as Nothing.
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpReturnOperatorStatusCompletedEventHandler(ByVal sender As Object, ByVal e As mpReturnOperatorStatusCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpReturnOperatorStatus, back to a String Result converted from slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpReturnOperatorStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpCreatePathForUploadCompletedEventHandler(ByVal sender As Object, ByVal e As mpCreatePathForUploadCompletedEventArgs)
    
    ''' <summary>
    ''' Argument class for mpCreatePathForUpload; the String returned is slot 0 converted, with no
    ''' other handling in this class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpCreatePathForUploadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The field is set once and not changed afterwards by this class.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpUploadFileAndroidCompletedEventHandler(ByVal sender As Object, ByVal e As mpUploadFileAndroidCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpUploadFileAndroid, a separate type from mpUploadFileCompletedEventArgs
    ''' though the two behave alike.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpUploadFileAndroidCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpCreateFieldAndTableCompletedEventHandler(ByVal sender As Object, ByVal e As mpCreateFieldAndTableCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpCreateFieldAndTable; Result throws the base class's exceptions before any
    ''' conversion is attempted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpCreateFieldAndTableCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Error takes precedence over Cancelled in this check, as in the other classes.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler type for mpVefifyUserAndSendOTP, named as it stands; code attaching to that event
    ''' must use this exact spelling.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpVefifyUserAndSendOTPCompletedEventHandler(ByVal sender As Object, ByVal e As mpVefifyUserAndSendOTPCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpVefifyUserAndSendOTPCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpReturnTableDetailsColWiseAllCompletedEventHandler(ByVal sender As Object, ByVal e As mpReturnTableDetailsColWiseAllCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpReturnTableDetailsColWiseAll, kept apart from the
    ''' mpReturnTableDetailsColWise class though both expose a String Result from slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpReturnTableDetailsColWiseAllCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpReturnOperatorDetailsColWiseAllCompletedEventHandler(ByVal sender As Object, ByVal e As mpReturnOperatorDetailsColWiseAllCompletedEventArgs)
    
    ''' <summary>
    ''' Argument class for mpReturnOperatorDetailsColWiseAll, with the same constructor and Result
    ''' rules.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpReturnOperatorDetailsColWiseAllCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Worked example: results {"a","b"} with no error returns "a"; "b" is never read.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpReturnOperatorMobileCompletedEventHandler(ByVal sender As Object, ByVal e As mpReturnOperatorMobileCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpReturnOperatorMobile; a Nothing slot 0 yields a Nothing Result rather than
    ''' an empty String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpReturnOperatorMobileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpUpdateDefaultSimMobNoAndOtherInfoCompletedEventHandler(ByVal sender As Object, ByVal e As mpUpdateDefaultSimMobNoAndOtherInfoCompletedEventArgs)
    
    ''' <summary>
    ''' Argument class for mpUpdateDefaultSimMobNoAndOtherInfo, carrying the String at slot 0 of its
    ''' results.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpUpdateDefaultSimMobNoAndOtherInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' CType goes through the VB runtime conversion under Option Strict Off, so a
                ' numeric slot 0 such as 42 comes back as "42".
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpCheckPartyLoginCompletedEventHandler(ByVal sender As Object, ByVal e As mpCheckPartyLoginCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpCheckPartyLogin, with the base class's Error, Cancelled and UserState
    ''' alongside the String Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpCheckPartyLoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' With an empty results array and no error, this indexing throws
                ' IndexOutOfRangeException.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpReturnTableDetailsPartyLoginColCompletedEventHandler(ByVal sender As Object, ByVal e As mpReturnTableDetailsPartyLoginColCompletedEventArgs)
    
    ''' <summary>
    ''' Argument class for mpReturnTableDetailsPartyLoginCol; Result follows the check-then-convert
    ''' order of the other classes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpReturnTableDetailsPartyLoginColCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpUpdateLoginStatusCompletedEventHandler(ByVal sender As Object, ByVal e As mpUpdateLoginStatusCompletedEventArgs)
    
    ''' <summary>
    ''' Event data for mpUpdateLoginStatus, returning slot 0 as a String once the call is known to
    ''' have neither failed nor been cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpUpdateLoginStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' A cancelled call never reaches this line, because the InvalidOperationException
                ' is thrown first.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler type for mpUpdateLoginStatusWithDefaultSim1No, separate from the mpUpdateLoginStatus
    ''' delegate above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub mpUpdateLoginStatusWithDefaultSim1NoCompletedEventHandler(ByVal sender As Object, ByVal e As mpUpdateLoginStatusWithDefaultSim1NoCompletedEventArgs)
    
    ''' <summary>
    ''' Last argument class in the file, for mpUpdateLoginStatusWithDefaultSim1No, with the same
    ''' shape and rules as the others.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mpUpdateLoginStatusWithDefaultSim1NoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Results array for this completion; Result reads its first element only.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Stores the array as given; a Nothing array here surfaces only as a
            ' NullReferenceException when Result is read after a successful call.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws for an error or a cancellation before slot 0 is read, as in every
                ' argument class above.
                Me.RaiseExceptionIfNecessary
                ' Worked example: results {"1"} with no error gives "1"; the same array with
                ' Cancelled = True gives InvalidOperationException instead.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
