' Calls a remote SOAP web service over HTTP. Each remote operation has four parts: a blocking
' method that sends the arguments and returns the first result, a pair of Async overloads that
' start the same call without waiting, a private callback that receives the outcome, and a public
' Completed event that passes it on to subscribers. Blocking calls go through Invoke and
' background calls through InvokeAsync of SoapHttpClientProtocol, and both look up the operation
' by method name, so names, parameter order and SOAP attributes must stay in step. The endpoint is
' read from application settings at construction. The Url and UseDefaultCredentials properties
' share one flag that decides whether leaving a local endpoint turns the caller's default
' credentials off again.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace org.telsavia
    
    ''' <summary>
    ''' Ties the class to the SOAP binding named pmsDcrServiceSoap. DebuggerStepThrough makes the
    ''' debugger step over these members rather than into them. The designer category "code" keeps
    ''' the class from opening in the component designer. The base class SoapHttpClientProtocol
    ''' supplies Invoke, InvokeAsync, CancelAsync, Url, UseDefaultCredentials, Timeout and the proxy
    ''' settings that every member here relies on.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="pmsDcrServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class pmsDcrService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Holds the delegate that InvokeAsync calls back when an asynchronous HelloWorld finishes.
        ''' It is Nothing until the first HelloWorldAsync call, which fills it once, and later calls
        ''' reuse it. Every other OperationCompleted field below works the same way for its own
        ''' operation and is touched only by that operation's Async overload.
        ''' </summary>
        Private HelloWorldOperationCompleted As System.Threading.SendOrPostCallback
        
        Private asWSCheckServicesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpPerformOperatorLoginOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpVerifyandSendSms_OldOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpSendSMSOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpReadValidSMSGatewayLinkOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpReturnLoginDetailOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpVerifyandSendSms_190317OperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpVerifyandSendSms_200317OperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpVerifyandSendSms_210317OperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpVerifyandSendSmsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpConvUnicodeStringOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for mpCreateUserLog. That operation returns no value, so its
        ''' callback builds a plain AsyncCompletedEventArgs rather than a result-carrying type.
        ''' </summary>
        Private mpCreateUserLogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpReturnOpSmsDetailOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpCreateSMSHistoryOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpCreateSMSHistoryAllOperationCompleted As System.Threading.SendOrPostCallback
        
        Private asSaveSMSHistoryOperationCompleted As System.Threading.SendOrPostCallback
        
        Private asSaveSMSHistory_oldOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpSaveSMSHistoryOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpReturnTableDetailsColWiseOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpOpActiveStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpReturnLicDetailsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpUploadClientDetailsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpUploadClientCollectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpUploadDCROperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpUploadFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for mpSaveOTPInfo, the only operation here whose blocking method
        ''' returns Object instead of String.
        ''' </summary>
        Private mpSaveOTPInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpReturnOperatorStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpCreatePathForUploadOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpUploadFileAndroidOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpCreateFieldAndTableOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpVefifyUserAndSendOTPOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpReturnTableDetailsColWiseAllOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpReturnOperatorDetailsColWiseAllOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpReturnOperatorMobileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpUpdateDefaultSimMobNoAndOtherInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpCheckPartyLoginOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpReturnTableDetailsPartyLoginColOperationCompleted As System.Threading.SendOrPostCallback
        
        Private mpUpdateLoginStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for the last operation in the class,
        ''' mpUpdateLoginStatusWithDefaultSim1No. Like the others, it is created lazily by the
        ''' state-taking Async overload.
        ''' </summary>
        Private mpUpdateLoginStatusWithDefaultSim1NoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether the credential choice is final. It is True when the caller has assigned
        ''' UseDefaultCredentials, or when the endpoint at construction was not local. While it is
        ''' False, moving Url from a local endpoint to a non-local one switches default credentials
        ''' back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Builds the proxy for the endpoint stored in application settings. It sets the credential
        ''' flag from whether that endpoint counts as local.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The address comes from the PmsPatch_org_telsavia_pmsDcrService setting. The
            ' assignment goes through the shadowed Url setter below, not straight to the base
            ' property. A relative or malformed address makes IsLocalFileSystemWebService throw
            ' here, so construction fails.
            Me.Url = My.MySettings.Default.PmsPatch_org_telsavia_pmsDcrService
            ' A localhost endpoint on port 1024 or higher gets the current user's default
            ' credentials, and the flag stays False to mark that choice as automatic. Any other
            ' endpoint sets the flag True, so later Url changes never touch credentials. Example:
            ' a setting for localhost port 8080 takes the first branch, while localhost port 80 or
            ' any other host takes the second.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' False here lets a later Url change to a remote host undo the automatic
                ' credential choice made on the line above.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Marks the credential decision as final for non-local endpoints, so the Url
                ' setter's reset never fires for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the endpoint can withdraw credentials that were
        ''' turned on only because the old endpoint was local. Code that reaches the proxy through a
        ''' SoapHttpClientProtocol reference bypasses this logic, because Shadows does not override.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are reset only when all three conditions hold: the current URL is
                ' local, nobody has set UseDefaultCredentials explicitly, and the new URL is not
                ' local. Example: built for localhost port 8080 (credentials on, flag False), then
                ' pointed at a remote host, so the credentials go off. Moving from localhost 8080
                ' to localhost 9090 leaves them on. Both the old and new values go through
                ' IsLocalFileSystemWebService, so a malformed new value throws before anything
                ' changes.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes through MyBase so the flag stays False. Going through the shadowed
                    ' property would mark the choice as explicit. Pointing Url back at a local
                    ' address later does not turn the credentials on again.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The address is stored only after the check, because the check reads the old
                ' value through MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment counts as the caller's explicit choice,
        ''' even re-assigning the current value. After that, the Url setter never changes
        ''' credentials on its own.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once set, the flag is never cleared anywhere in the class. The explicit choice
                ' therefore lasts for the life of the instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only from OnHelloWorldOperationCompleted, after an asynchronous HelloWorld
        ''' finishes, fails or is cancelled. Each Completed event below is likewise raised only by
        ''' its matching private callback and only for calls started through the Async overloads.
        ''' The blocking methods never raise these events.
        ''' </summary>
        Public Event HelloWorldCompleted As HelloWorldCompletedEventHandler
        
        Public Event asWSCheckServicesCompleted As asWSCheckServicesCompletedEventHandler
        
        Public Event mpPerformOperatorLoginCompleted As mpPerformOperatorLoginCompletedEventHandler
        
        Public Event mpVerifyandSendSms_OldCompleted As mpVerifyandSendSms_OldCompletedEventHandler
        
        Public Event mpSendSMSCompleted As mpSendSMSCompletedEventHandler
        
        Public Event mpReadValidSMSGatewayLinkCompleted As mpReadValidSMSGatewayLinkCompletedEventHandler
        
        Public Event mpReturnLoginDetailCompleted As mpReturnLoginDetailCompletedEventHandler
        
        Public Event mpVerifyandSendSms_190317Completed As mpVerifyandSendSms_190317CompletedEventHandler
        
        Public Event mpVerifyandSendSms_200317Completed As mpVerifyandSendSms_200317CompletedEventHandler
        
        Public Event mpVerifyandSendSms_210317Completed As mpVerifyandSendSms_210317CompletedEventHandler
        
        Public Event mpVerifyandSendSmsCompleted As mpVerifyandSendSmsCompletedEventHandler
        
        Public Event mpConvUnicodeStringCompleted As mpConvUnicodeStringCompletedEventHandler
        
        ''' <summary>
        ''' Raised with AsyncCompletedEventArgs carrying only Error, Cancelled and UserState,
        ''' because mpCreateUserLog has no return value. The events for mpCreateSMSHistory,
        ''' mpCreateSMSHistoryAll, asSaveSMSHistory, asSaveSMSHistory_old and mpSaveSMSHistory are
        ''' raised the same way.
        ''' </summary>
        Public Event mpCreateUserLogCompleted As mpCreateUserLogCompletedEventHandler
        
        Public Event mpReturnOpSmsDetailCompleted As mpReturnOpSmsDetailCompletedEventHandler
        
        Public Event mpCreateSMSHistoryCompleted As mpCreateSMSHistoryCompletedEventHandler
        
        Public Event mpCreateSMSHistoryAllCompleted As mpCreateSMSHistoryAllCompletedEventHandler
        
        Public Event asSaveSMSHistoryCompleted As asSaveSMSHistoryCompletedEventHandler
        
        Public Event asSaveSMSHistory_oldCompleted As asSaveSMSHistory_oldCompletedEventHandler
        
        Public Event mpSaveSMSHistoryCompleted As mpSaveSMSHistoryCompletedEventHandler
        
        Public Event mpReturnTableDetailsColWiseCompleted As mpReturnTableDetailsColWiseCompletedEventHandler
        
        Public Event mpOpActiveStatusCompleted As mpOpActiveStatusCompletedEventHandler
        
        Public Event mpReturnLicDetailsCompleted As mpReturnLicDetailsCompletedEventHandler
        
        Public Event mpUploadClientDetailsCompleted As mpUploadClientDetailsCompletedEventHandler
        
        Public Event mpUploadClientCollectionCompleted As mpUploadClientCollectionCompletedEventHandler
        
        Public Event mpUploadDCRCompleted As mpUploadDCRCompletedEventHandler
        
        Public Event mpUploadFileCompleted As mpUploadFileCompletedEventHandler
        
        ''' <summary>
        ''' Raised for mpSaveOTPInfo. Its result is an untyped Object rather than a String.
        ''' </summary>
        Public Event mpSaveOTPInfoCompleted As mpSaveOTPInfoCompletedEventHandler
        
        Public Event mpReturnOperatorStatusCompleted As mpReturnOperatorStatusCompletedEventHandler
        
        Public Event mpCreatePathForUploadCompleted As mpCreatePathForUploadCompletedEventHandler
        
        Public Event mpUploadFileAndroidCompleted As mpUploadFileAndroidCompletedEventHandler
        
        Public Event mpCreateFieldAndTableCompleted As mpCreateFieldAndTableCompletedEventHandler
        
        Public Event mpVefifyUserAndSendOTPCompleted As mpVefifyUserAndSendOTPCompletedEventHandler
        
        Public Event mpReturnTableDetailsColWiseAllCompleted As mpReturnTableDetailsColWiseAllCompletedEventHandler
        
        Public Event mpReturnOperatorDetailsColWiseAllCompleted As mpReturnOperatorDetailsColWiseAllCompletedEventHandler
        
        Public Event mpReturnOperatorMobileCompleted As mpReturnOperatorMobileCompletedEventHandler
        
        Public Event mpUpdateDefaultSimMobNoAndOtherInfoCompleted As mpUpdateDefaultSimMobNoAndOtherInfoCompletedEventHandler
        
        Public Event mpCheckPartyLoginCompleted As mpCheckPartyLoginCompletedEventHandler
        
        Public Event mpReturnTableDetailsPartyLoginColCompleted As mpReturnTableDetailsPartyLoginColCompletedEventHandler
        
        Public Event mpUpdateLoginStatusCompleted As mpUpdateLoginStatusCompletedEventHandler
        
        Public Event mpUpdateLoginStatusWithDefaultSim1NoCompleted As mpUpdateLoginStatusWithDefaultSim1NoCompletedEventHandler
        
        ''' <summary>
        ''' Sends a parameterless HelloWorld request and blocks until the reply or a failure. The
        ''' SoapDocumentMethod attribute fixes the SOAPAction header, the request and response
        ''' namespaces, literal encoding and the wrapped style, so the body is one element named
        ''' after the operation with one child per argument. Invoke finds this attribute through the
        ''' method name it is given, so that string must equal the method's own name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HelloWorld", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld() As String
            ' New Object(-1) {} is an empty array, since an upper bound of -1 gives zero elements.
            ' Invoke returns the deserialized return value first, followed by any out values. A
            ' server fault surfaces as a SoapException and an HTTP failure as a WebException, both
            ' thrown to the caller.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            ' CType to String passes Nothing through, so a nil return value comes back as Nothing
            ' rather than raising an error.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Convenience overload that starts the call with a Nothing user state. The reply arrives
        ''' only through HelloWorldCompleted, where handlers will see UserState as Nothing.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync()
            Me.HelloWorldAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Creates the completion delegate on first use and keeps it, so repeated calls share one
        ''' delegate. InvokeAsync creates an AsyncOperation for the call, so the callback and the
        ''' event run on the synchronization context that was current here. On a UI thread, that
        ''' means the UI thread. A non-Nothing userState tags the call for CancelAsync, and the base
        ''' class rejects a second call whose state matches one still outstanding.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync(ByVal userState As Object)
            If (Me.HelloWorldOperationCompleted Is Nothing) Then
                Me.HelloWorldOperationCompleted = AddressOf Me.OnHelloWorldOperationCompleted
            End If
            ' The operation name and the empty argument array must match the blocking HelloWorld
            ' method. InvokeAsync reads that method's SOAP attribute by name to build the request.
            Me.InvokeAsync("HelloWorld", New Object(-1) {}, Me.HelloWorldOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the asynchronous HelloWorld ends. HelloWorldCompletedEvent is the hidden
        ''' backing field that Visual Basic creates for the event, so the test skips all work when
        ''' nobody has subscribed. The argument is the InvokeCompletedEventArgs that the base class
        ''' passes to InvokeAsync callbacks.
        ''' </summary>
        Private Sub OnHelloWorldOperationCompleted(ByVal arg As Object)
            If (Not (Me.HelloWorldCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are passed unchanged into
                ' HelloWorldCompletedEventArgs. A handler needs to check Error and Cancelled
                ' first, because a failed or cancelled call carries no return value.
                RaiseEvent HelloWorldCompleted(Me, New HelloWorldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with four arguments: an Integer service type, two strings and a Boolean.
        ''' The Integer and Boolean are serialized as schema int and boolean. asCurrentDate is sent
        ''' as the caller's string without conversion, so its format is whatever the caller and
        ''' server agree on.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/asWSCheckServices", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function asWSCheckServices(ByVal asServiceType As Integer, ByVal asPartyReg As String, ByVal asCurrentDate As String, ByVal asCheckRegistrationValidity As Boolean) As String
            ' Invoke serializes the array by position against this method's parameter list.
            ' Reordering either the array or the signature without the other would put values into
            ' the wrong elements.
            Dim results() As Object = Me.Invoke("asWSCheckServices", New Object() {asServiceType, asPartyReg, asCurrentDate, asCheckRegistrationValidity})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub asWSCheckServicesAsync(ByVal asServiceType As Integer, ByVal asPartyReg As String, ByVal asCurrentDate As String, ByVal asCheckRegistrationValidity As Boolean)
            Me.asWSCheckServicesAsync(asServiceType, asPartyReg, asCurrentDate, asCheckRegistrationValidity, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts asWSCheckServices in the background with the same four arguments in the same
        ''' order, creating the shared completion delegate on first use. The result comes back
        ''' through asWSCheckServicesCompleted on the caller's synchronization context.
        ''' </summary>
        Public Overloads Sub asWSCheckServicesAsync(ByVal asServiceType As Integer, ByVal asPartyReg As String, ByVal asCurrentDate As String, ByVal asCheckRegistrationValidity As Boolean, ByVal userState As Object)
            If (Me.asWSCheckServicesOperationCompleted Is Nothing) Then
                Me.asWSCheckServicesOperationCompleted = AddressOf Me.OnasWSCheckServicesOperationCompleted
            End If
            Me.InvokeAsync("asWSCheckServices", New Object() {asServiceType, asPartyReg, asCurrentDate, asCheckRegistrationValidity}, Me.asWSCheckServicesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the finished asWSCheckServices call to subscribers, wrapping the base
        ''' InvokeCompletedEventArgs in asWSCheckServicesCompletedEventArgs. Nothing is built when
        ''' the event has no handlers.
        ''' </summary>
        Private Sub OnasWSCheckServicesOperationCompleted(ByVal arg As Object)
            If (Not (Me.asWSCheckServicesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent asWSCheckServicesCompleted(Me, New asWSCheckServicesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call that sends username, password and constr as three string elements in the
        ''' SOAP body and returns the server's single string reply. A Nothing argument is still sent
        ''' as an element, and the server's handling of it decides the outcome.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpPerformOperatorLogin", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpPerformOperatorLogin(ByVal username As String, ByVal password As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpPerformOperatorLogin", New Object() {username, password, constr})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Starts mpPerformOperatorLogin without a user state. The reply arrives only through
        ''' mpPerformOperatorLoginCompleted.
        ''' </summary>
        Public Overloads Sub mpPerformOperatorLoginAsync(ByVal username As String, ByVal password As String, ByVal constr As String)
            Me.mpPerformOperatorLoginAsync(username, password, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Creates the completion delegate once, then hands the three arguments to InvokeAsync in
        ''' the same order as the blocking method. Concurrent calls need distinct non-Nothing
        ''' userState values if they are to be told apart or cancelled one by one.
        ''' </summary>
        Public Overloads Sub mpPerformOperatorLoginAsync(ByVal username As String, ByVal password As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpPerformOperatorLoginOperationCompleted Is Nothing) Then
                Me.mpPerformOperatorLoginOperationCompleted = AddressOf Me.OnmpPerformOperatorLoginOperationCompleted
            End If
            Me.InvokeAsync("mpPerformOperatorLogin", New Object() {username, password, constr}, Me.mpPerformOperatorLoginOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Passes the outcome of an asynchronous mpPerformOperatorLogin to subscribers of
        ''' mpPerformOperatorLoginCompleted, but only when at least one handler is attached.
        ''' </summary>
        Private Sub OnmpPerformOperatorLoginOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpPerformOperatorLoginCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpPerformOperatorLoginCompleted(Me, New mpPerformOperatorLoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with username, mobile, msg and constr. mpVerifyandSendSms_Old,
        ''' mpVerifyandSendSms_190317, mpVerifyandSendSms_200317, mpVerifyandSendSms_210317 and
        ''' mpVerifyandSendSms share this exact signature. They differ only in operation name and
        ''' SOAPAction, so picking the wrong one reaches a different server operation without any
        ''' compile-time warning.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpVerifyandSendSms_Old", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpVerifyandSendSms_Old(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String) As String
            ' The operation name string must stay identical to the method name. Invoke uses it to
            ' look up this method's SOAP attribute.
            Dim results() As Object = Me.Invoke("mpVerifyandSendSms_Old", New Object() {username, mobile, msg, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpVerifyandSendSms_OldAsync(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String)
            Me.mpVerifyandSendSms_OldAsync(username, mobile, msg, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpVerifyandSendSms_Old with the same argument order. The completion
        ''' delegate is created on first use and reused.
        ''' </summary>
        Public Overloads Sub mpVerifyandSendSms_OldAsync(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpVerifyandSendSms_OldOperationCompleted Is Nothing) Then
                Me.mpVerifyandSendSms_OldOperationCompleted = AddressOf Me.OnmpVerifyandSendSms_OldOperationCompleted
            End If
            Me.InvokeAsync("mpVerifyandSendSms_Old", New Object() {username, mobile, msg, constr}, Me.mpVerifyandSendSms_OldOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpVerifyandSendSms_OldCompleted with the call's result, error, cancellation flag
        ''' and user state. Nothing happens when the event has no subscribers.
        ''' </summary>
        Private Sub OnmpVerifyandSendSms_OldOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpVerifyandSendSms_OldCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpVerifyandSendSms_OldCompleted(Me, New mpVerifyandSendSms_OldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call whose third argument, providerno, is an Integer, so it is sent as a schema
        ''' int. The other three are strings. The argument order is mobile, smstext, providerno,
        ''' senderid.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpSendSMS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpSendSMS(ByVal mobile As String, ByVal smstext As String, ByVal providerno As Integer, ByVal senderid As String) As String
            ' The array keeps the signature order, which matters because Invoke maps values to
            ' elements by position.
            Dim results() As Object = Me.Invoke("mpSendSMS", New Object() {mobile, smstext, providerno, senderid})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpSendSMSAsync(ByVal mobile As String, ByVal smstext As String, ByVal providerno As Integer, ByVal senderid As String)
            Me.mpSendSMSAsync(mobile, smstext, providerno, senderid, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts mpSendSMS in the background. The completion delegate is created once, and the
        ''' outcome arrives through mpSendSMSCompleted on the caller's synchronization context.
        ''' </summary>
        Public Overloads Sub mpSendSMSAsync(ByVal mobile As String, ByVal smstext As String, ByVal providerno As Integer, ByVal senderid As String, ByVal userState As Object)
            If (Me.mpSendSMSOperationCompleted Is Nothing) Then
                Me.mpSendSMSOperationCompleted = AddressOf Me.OnmpSendSMSOperationCompleted
            End If
            Me.InvokeAsync("mpSendSMS", New Object() {mobile, smstext, providerno, senderid}, Me.mpSendSMSOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Hands the finished mpSendSMS call to subscribers as mpSendSMSCompletedEventArgs built
        ''' from the base class's completion data.
        ''' </summary>
        Private Sub OnmpSendSMSOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpSendSMSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpSendSMSCompleted(Me, New mpSendSMSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call that passes a file name string and an Integer line number to the server
        ''' and returns its string reply. The Integer is sent as a schema int, so a 0 or negative
        ''' value still goes over the wire as given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpReadValidSMSGatewayLink", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpReadValidSMSGatewayLink(ByVal filename As String, ByVal lineno As Integer) As String
            Dim results() As Object = Me.Invoke("mpReadValidSMSGatewayLink", New Object() {filename, lineno})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpReadValidSMSGatewayLinkAsync(ByVal filename As String, ByVal lineno As Integer)
            Me.mpReadValidSMSGatewayLinkAsync(filename, lineno, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpReadValidSMSGatewayLink with filename and lineno in signature
        ''' order.
        ''' </summary>
        Public Overloads Sub mpReadValidSMSGatewayLinkAsync(ByVal filename As String, ByVal lineno As Integer, ByVal userState As Object)
            If (Me.mpReadValidSMSGatewayLinkOperationCompleted Is Nothing) Then
                Me.mpReadValidSMSGatewayLinkOperationCompleted = AddressOf Me.OnmpReadValidSMSGatewayLinkOperationCompleted
            End If
            Me.InvokeAsync("mpReadValidSMSGatewayLink", New Object() {filename, lineno}, Me.mpReadValidSMSGatewayLinkOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Delivers the asynchronous mpReadValidSMSGatewayLink outcome through
        ''' mpReadValidSMSGatewayLinkCompleted, if any handler is attached.
        ''' </summary>
        Private Sub OnmpReadValidSMSGatewayLinkOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpReadValidSMSGatewayLinkCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpReadValidSMSGatewayLinkCompleted(Me, New mpReadValidSMSGatewayLinkCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with a single string argument, sno, returning the server's string reply.
        ''' mpReturnOpSmsDetail has the same one-argument shape under a different operation name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpReturnLoginDetail", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpReturnLoginDetail(ByVal sno As String) As String
            Dim results() As Object = Me.Invoke("mpReturnLoginDetail", New Object() {sno})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpReturnLoginDetailAsync(ByVal sno As String)
            Me.mpReturnLoginDetailAsync(sno, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts mpReturnLoginDetail in the background, creating the completion delegate on first
        ''' use.
        ''' </summary>
        Public Overloads Sub mpReturnLoginDetailAsync(ByVal sno As String, ByVal userState As Object)
            If (Me.mpReturnLoginDetailOperationCompleted Is Nothing) Then
                Me.mpReturnLoginDetailOperationCompleted = AddressOf Me.OnmpReturnLoginDetailOperationCompleted
            End If
            Me.InvokeAsync("mpReturnLoginDetail", New Object() {sno}, Me.mpReturnLoginDetailOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpReturnLoginDetailCompleted with the finished call's data when there are
        ''' subscribers.
        ''' </summary>
        Private Sub OnmpReturnLoginDetailOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpReturnLoginDetailCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpReturnLoginDetailCompleted(Me, New mpReturnLoginDetailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same four string arguments as mpVerifyandSendSms_Old, sent to the
        ''' mpVerifyandSendSms_190317 operation under its own SOAPAction.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpVerifyandSendSms_190317", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpVerifyandSendSms_190317(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpVerifyandSendSms_190317", New Object() {username, mobile, msg, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpVerifyandSendSms_190317Async(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String)
            Me.mpVerifyandSendSms_190317Async(username, mobile, msg, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpVerifyandSendSms_190317. It has its own delegate field and event,
        ''' so handlers attached to the other mpVerifyandSendSms variants never see its result.
        ''' </summary>
        Public Overloads Sub mpVerifyandSendSms_190317Async(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpVerifyandSendSms_190317OperationCompleted Is Nothing) Then
                Me.mpVerifyandSendSms_190317OperationCompleted = AddressOf Me.OnmpVerifyandSendSms_190317OperationCompleted
            End If
            Me.InvokeAsync("mpVerifyandSendSms_190317", New Object() {username, mobile, msg, constr}, Me.mpVerifyandSendSms_190317OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the asynchronous mpVerifyandSendSms_190317 result to its own Completed event
        ''' only.
        ''' </summary>
        Private Sub OnmpVerifyandSendSms_190317OperationCompleted(ByVal arg As Object)
            If (Not (Me.mpVerifyandSendSms_190317CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpVerifyandSendSms_190317Completed(Me, New mpVerifyandSendSms_190317CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same four string arguments, sent to the mpVerifyandSendSms_200317 operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpVerifyandSendSms_200317", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpVerifyandSendSms_200317(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpVerifyandSendSms_200317", New Object() {username, mobile, msg, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpVerifyandSendSms_200317Async(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String)
            Me.mpVerifyandSendSms_200317Async(username, mobile, msg, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpVerifyandSendSms_200317, using the operation name and argument
        ''' order of the blocking method.
        ''' </summary>
        Public Overloads Sub mpVerifyandSendSms_200317Async(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpVerifyandSendSms_200317OperationCompleted Is Nothing) Then
                Me.mpVerifyandSendSms_200317OperationCompleted = AddressOf Me.OnmpVerifyandSendSms_200317OperationCompleted
            End If
            Me.InvokeAsync("mpVerifyandSendSms_200317", New Object() {username, mobile, msg, constr}, Me.mpVerifyandSendSms_200317OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpVerifyandSendSms_200317Completed when the background call ends and someone is
        ''' listening.
        ''' </summary>
        Private Sub OnmpVerifyandSendSms_200317OperationCompleted(ByVal arg As Object)
            If (Not (Me.mpVerifyandSendSms_200317CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpVerifyandSendSms_200317Completed(Me, New mpVerifyandSendSms_200317CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same four string arguments, sent to the mpVerifyandSendSms_210317 operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpVerifyandSendSms_210317", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpVerifyandSendSms_210317(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpVerifyandSendSms_210317", New Object() {username, mobile, msg, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpVerifyandSendSms_210317Async(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String)
            Me.mpVerifyandSendSms_210317Async(username, mobile, msg, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpVerifyandSendSms_210317, with its completion delegate created once
        ''' and reused.
        ''' </summary>
        Public Overloads Sub mpVerifyandSendSms_210317Async(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpVerifyandSendSms_210317OperationCompleted Is Nothing) Then
                Me.mpVerifyandSendSms_210317OperationCompleted = AddressOf Me.OnmpVerifyandSendSms_210317OperationCompleted
            End If
            Me.InvokeAsync("mpVerifyandSendSms_210317", New Object() {username, mobile, msg, constr}, Me.mpVerifyandSendSms_210317OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Delivers the mpVerifyandSendSms_210317 outcome to that variant's subscribers.
        ''' </summary>
        Private Sub OnmpVerifyandSendSms_210317OperationCompleted(ByVal arg As Object)
            If (Not (Me.mpVerifyandSendSms_210317CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpVerifyandSendSms_210317Completed(Me, New mpVerifyandSendSms_210317CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The unsuffixed variant of the four-argument mpVerifyandSendSms family. It uses its own
        ''' SOAPAction and its own result event.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpVerifyandSendSms", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpVerifyandSendSms(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpVerifyandSendSms", New Object() {username, mobile, msg, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpVerifyandSendSmsAsync(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String)
            Me.mpVerifyandSendSmsAsync(username, mobile, msg, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts mpVerifyandSendSms without blocking. The reply is delivered through
        ''' mpVerifyandSendSmsCompleted.
        ''' </summary>
        Public Overloads Sub mpVerifyandSendSmsAsync(ByVal username As String, ByVal mobile As String, ByVal msg As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpVerifyandSendSmsOperationCompleted Is Nothing) Then
                Me.mpVerifyandSendSmsOperationCompleted = AddressOf Me.OnmpVerifyandSendSmsOperationCompleted
            End If
            Me.InvokeAsync("mpVerifyandSendSms", New Object() {username, mobile, msg, constr}, Me.mpVerifyandSendSmsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Builds mpVerifyandSendSmsCompletedEventArgs from the finished call and raises the event
        ''' when handlers exist.
        ''' </summary>
        Private Sub OnmpVerifyandSendSmsOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpVerifyandSendSmsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpVerifyandSendSmsCompleted(Me, New mpVerifyandSendSmsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call that sends one string and returns the server's string reply. Characters
        ''' outside ASCII travel inside the XML body, so the request is encoded as XML text and no
        ''' separate conversion is needed on this side.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpConvUnicodeString", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpConvUnicodeString(ByVal unicodestring As String) As String
            Dim results() As Object = Me.Invoke("mpConvUnicodeString", New Object() {unicodestring})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpConvUnicodeStringAsync(ByVal unicodestring As String)
            Me.mpConvUnicodeStringAsync(unicodestring, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpConvUnicodeString with a single argument.
        ''' </summary>
        Public Overloads Sub mpConvUnicodeStringAsync(ByVal unicodestring As String, ByVal userState As Object)
            If (Me.mpConvUnicodeStringOperationCompleted Is Nothing) Then
                Me.mpConvUnicodeStringOperationCompleted = AddressOf Me.OnmpConvUnicodeStringOperationCompleted
            End If
            Me.InvokeAsync("mpConvUnicodeString", New Object() {unicodestring}, Me.mpConvUnicodeStringOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpConvUnicodeStringCompleted with the result once the background call ends, if
        ''' anyone subscribed.
        ''' </summary>
        Private Sub OnmpConvUnicodeStringOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpConvUnicodeStringCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpConvUnicodeStringCompleted(Me, New mpConvUnicodeStringCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with no return value. It still waits for the server's response, so faults
        ''' and transport errors are thrown here even though nothing is returned. The four string
        ''' arguments are sent in the order username, ip, cp, repotttpe.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpCreateUserLog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub mpCreateUserLog(ByVal username As String, ByVal ip As String, ByVal cp As String, ByVal repotttpe As String)
            ' The result array from Invoke is discarded, since the response element carries no
            ' return value for this operation.
            Me.Invoke("mpCreateUserLog", New Object() {username, ip, cp, repotttpe})
        End Sub
        
        Public Overloads Sub mpCreateUserLogAsync(ByVal username As String, ByVal ip As String, ByVal cp As String, ByVal repotttpe As String)
            Me.mpCreateUserLogAsync(username, ip, cp, repotttpe, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts mpCreateUserLog in the background. Callers learn of success or failure only
        ''' through mpCreateUserLogCompleted, and only if they subscribe.
        ''' </summary>
        Public Overloads Sub mpCreateUserLogAsync(ByVal username As String, ByVal ip As String, ByVal cp As String, ByVal repotttpe As String, ByVal userState As Object)
            If (Me.mpCreateUserLogOperationCompleted Is Nothing) Then
                Me.mpCreateUserLogOperationCompleted = AddressOf Me.OnmpCreateUserLogOperationCompleted
            End If
            Me.InvokeAsync("mpCreateUserLog", New Object() {username, ip, cp, repotttpe}, Me.mpCreateUserLogOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Uses plain AsyncCompletedEventArgs because there is no result to pass. Handlers can
        ''' inspect only Error, Cancelled and UserState.
        ''' </summary>
        Private Sub OnmpCreateUserLogOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpCreateUserLogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpCreateUserLogCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking one-argument call with the same shape as mpReturnLoginDetail but a different
        ''' operation name, returning the server's string reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpReturnOpSmsDetail", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpReturnOpSmsDetail(ByVal sno As String) As String
            Dim results() As Object = Me.Invoke("mpReturnOpSmsDetail", New Object() {sno})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpReturnOpSmsDetailAsync(ByVal sno As String)
            Me.mpReturnOpSmsDetailAsync(sno, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpReturnOpSmsDetail, creating its completion delegate on first use.
        ''' </summary>
        Public Overloads Sub mpReturnOpSmsDetailAsync(ByVal sno As String, ByVal userState As Object)
            If (Me.mpReturnOpSmsDetailOperationCompleted Is Nothing) Then
                Me.mpReturnOpSmsDetailOperationCompleted = AddressOf Me.OnmpReturnOpSmsDetailOperationCompleted
            End If
            Me.InvokeAsync("mpReturnOpSmsDetail", New Object() {sno}, Me.mpReturnOpSmsDetailOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpReturnOpSmsDetailCompleted with the result when subscribers are attached.
        ''' </summary>
        Private Sub OnmpReturnOpSmsDetailOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpReturnOpSmsDetailCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpReturnOpSmsDetailCompleted(Me, New mpReturnOpSmsDetailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with no return value that sends five strings: regno, asMobileNo, smsMsg,
        ''' asComputerName, asSourceoperator. mpCreateSMSHistoryAll takes the same five in the same
        ''' order under another operation name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpCreateSMSHistory", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub mpCreateSMSHistory(ByVal regno As String, ByVal asMobileNo As String, ByVal smsMsg As String, ByVal asComputerName As String, ByVal asSourceoperator As String)
            ' Nothing is read from the result; the call only succeeds or throws.
            Me.Invoke("mpCreateSMSHistory", New Object() {regno, asMobileNo, smsMsg, asComputerName, asSourceoperator})
        End Sub
        
        Public Overloads Sub mpCreateSMSHistoryAsync(ByVal regno As String, ByVal asMobileNo As String, ByVal smsMsg As String, ByVal asComputerName As String, ByVal asSourceoperator As String)
            Me.mpCreateSMSHistoryAsync(regno, asMobileNo, smsMsg, asComputerName, asSourceoperator, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpCreateSMSHistory. The outcome reaches callers only through
        ''' mpCreateSMSHistoryCompleted.
        ''' </summary>
        Public Overloads Sub mpCreateSMSHistoryAsync(ByVal regno As String, ByVal asMobileNo As String, ByVal smsMsg As String, ByVal asComputerName As String, ByVal asSourceoperator As String, ByVal userState As Object)
            If (Me.mpCreateSMSHistoryOperationCompleted Is Nothing) Then
                Me.mpCreateSMSHistoryOperationCompleted = AddressOf Me.OnmpCreateSMSHistoryOperationCompleted
            End If
            Me.InvokeAsync("mpCreateSMSHistory", New Object() {regno, asMobileNo, smsMsg, asComputerName, asSourceoperator}, Me.mpCreateSMSHistoryOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Reports completion with AsyncCompletedEventArgs, as there is no return value to forward.
        ''' </summary>
        Private Sub OnmpCreateSMSHistoryOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpCreateSMSHistoryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpCreateSMSHistoryCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with no return value that mirrors mpCreateSMSHistory's five arguments but
        ''' targets the mpCreateSMSHistoryAll operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpCreateSMSHistoryAll", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub mpCreateSMSHistoryAll(ByVal regno As String, ByVal asMobileNo As String, ByVal smsMsg As String, ByVal asComputerName As String, ByVal asSourceoperator As String)
            Me.Invoke("mpCreateSMSHistoryAll", New Object() {regno, asMobileNo, smsMsg, asComputerName, asSourceoperator})
        End Sub
        
        Public Overloads Sub mpCreateSMSHistoryAllAsync(ByVal regno As String, ByVal asMobileNo As String, ByVal smsMsg As String, ByVal asComputerName As String, ByVal asSourceoperator As String)
            Me.mpCreateSMSHistoryAllAsync(regno, asMobileNo, smsMsg, asComputerName, asSourceoperator, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts mpCreateSMSHistoryAll in the background with the same argument order as the
        ''' blocking form.
        ''' </summary>
        Public Overloads Sub mpCreateSMSHistoryAllAsync(ByVal regno As String, ByVal asMobileNo As String, ByVal smsMsg As String, ByVal asComputerName As String, ByVal asSourceoperator As String, ByVal userState As Object)
            If (Me.mpCreateSMSHistoryAllOperationCompleted Is Nothing) Then
                Me.mpCreateSMSHistoryAllOperationCompleted = AddressOf Me.OnmpCreateSMSHistoryAllOperationCompleted
            End If
            Me.InvokeAsync("mpCreateSMSHistoryAll", New Object() {regno, asMobileNo, smsMsg, asComputerName, asSourceoperator}, Me.mpCreateSMSHistoryAllOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Signals completion of mpCreateSMSHistoryAll with AsyncCompletedEventArgs only.
        ''' </summary>
        Private Sub OnmpCreateSMSHistoryAllOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpCreateSMSHistoryAllCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpCreateSMSHistoryAllCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with no return value that sends six strings: RegNo, MobileNo, SMSText,
        ''' SMSFrom, FromComputer, OperatorName. asSaveSMSHistory_old has the identical list.
        ''' mpSaveSMSHistory adds a seventh, mobgroup.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/asSaveSMSHistory", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub asSaveSMSHistory(ByVal RegNo As String, ByVal MobileNo As String, ByVal SMSText As String, ByVal SMSFrom As String, ByVal FromComputer As String, ByVal OperatorName As String)
            Me.Invoke("asSaveSMSHistory", New Object() {RegNo, MobileNo, SMSText, SMSFrom, FromComputer, OperatorName})
        End Sub
        
        Public Overloads Sub asSaveSMSHistoryAsync(ByVal RegNo As String, ByVal MobileNo As String, ByVal SMSText As String, ByVal SMSFrom As String, ByVal FromComputer As String, ByVal OperatorName As String)
            Me.asSaveSMSHistoryAsync(RegNo, MobileNo, SMSText, SMSFrom, FromComputer, OperatorName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of asSaveSMSHistory, with its own delegate field and event.
        ''' </summary>
        Public Overloads Sub asSaveSMSHistoryAsync(ByVal RegNo As String, ByVal MobileNo As String, ByVal SMSText As String, ByVal SMSFrom As String, ByVal FromComputer As String, ByVal OperatorName As String, ByVal userState As Object)
            If (Me.asSaveSMSHistoryOperationCompleted Is Nothing) Then
                Me.asSaveSMSHistoryOperationCompleted = AddressOf Me.OnasSaveSMSHistoryOperationCompleted
            End If
            Me.InvokeAsync("asSaveSMSHistory", New Object() {RegNo, MobileNo, SMSText, SMSFrom, FromComputer, OperatorName}, Me.asSaveSMSHistoryOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Reports the end of an asynchronous asSaveSMSHistory with error, cancellation and user
        ''' state only.
        ''' </summary>
        Private Sub OnasSaveSMSHistoryOperationCompleted(ByVal arg As Object)
            If (Not (Me.asSaveSMSHistoryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent asSaveSMSHistoryCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with no return value and the same six arguments as asSaveSMSHistory,
        ''' directed at the asSaveSMSHistory_old operation through its own SOAPAction.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/asSaveSMSHistory_old", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub asSaveSMSHistory_old(ByVal RegNo As String, ByVal MobileNo As String, ByVal SMSText As String, ByVal SMSFrom As String, ByVal FromComputer As String, ByVal OperatorName As String)
            Me.Invoke("asSaveSMSHistory_old", New Object() {RegNo, MobileNo, SMSText, SMSFrom, FromComputer, OperatorName})
        End Sub
        
        Public Overloads Sub asSaveSMSHistory_oldAsync(ByVal RegNo As String, ByVal MobileNo As String, ByVal SMSText As String, ByVal SMSFrom As String, ByVal FromComputer As String, ByVal OperatorName As String)
            Me.asSaveSMSHistory_oldAsync(RegNo, MobileNo, SMSText, SMSFrom, FromComputer, OperatorName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts asSaveSMSHistory_old in the background. Its completion is separate from that of
        ''' asSaveSMSHistory.
        ''' </summary>
        Public Overloads Sub asSaveSMSHistory_oldAsync(ByVal RegNo As String, ByVal MobileNo As String, ByVal SMSText As String, ByVal SMSFrom As String, ByVal FromComputer As String, ByVal OperatorName As String, ByVal userState As Object)
            If (Me.asSaveSMSHistory_oldOperationCompleted Is Nothing) Then
                Me.asSaveSMSHistory_oldOperationCompleted = AddressOf Me.OnasSaveSMSHistory_oldOperationCompleted
            End If
            Me.InvokeAsync("asSaveSMSHistory_old", New Object() {RegNo, MobileNo, SMSText, SMSFrom, FromComputer, OperatorName}, Me.asSaveSMSHistory_oldOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises asSaveSMSHistory_oldCompleted with AsyncCompletedEventArgs when handlers exist.
        ''' </summary>
        Private Sub OnasSaveSMSHistory_oldOperationCompleted(ByVal arg As Object)
            If (Not (Me.asSaveSMSHistory_oldCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent asSaveSMSHistory_oldCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with no return value and seven arguments, with mobgroup appended after the
        ''' six that asSaveSMSHistory sends. Dropping or moving mobgroup in the array would shift it
        ''' into the wrong element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpSaveSMSHistory", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub mpSaveSMSHistory(ByVal RegNo As String, ByVal MobileNo As String, ByVal SMSText As String, ByVal SMSFrom As String, ByVal FromComputer As String, ByVal OperatorName As String, ByVal mobgroup As String)
            Me.Invoke("mpSaveSMSHistory", New Object() {RegNo, MobileNo, SMSText, SMSFrom, FromComputer, OperatorName, mobgroup})
        End Sub
        
        Public Overloads Sub mpSaveSMSHistoryAsync(ByVal RegNo As String, ByVal MobileNo As String, ByVal SMSText As String, ByVal SMSFrom As String, ByVal FromComputer As String, ByVal OperatorName As String, ByVal mobgroup As String)
            Me.mpSaveSMSHistoryAsync(RegNo, MobileNo, SMSText, SMSFrom, FromComputer, OperatorName, mobgroup, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpSaveSMSHistory. The eight-parameter overload carries the extra
        ''' userState after mobgroup.
        ''' </summary>
        Public Overloads Sub mpSaveSMSHistoryAsync(ByVal RegNo As String, ByVal MobileNo As String, ByVal SMSText As String, ByVal SMSFrom As String, ByVal FromComputer As String, ByVal OperatorName As String, ByVal mobgroup As String, ByVal userState As Object)
            If (Me.mpSaveSMSHistoryOperationCompleted Is Nothing) Then
                Me.mpSaveSMSHistoryOperationCompleted = AddressOf Me.OnmpSaveSMSHistoryOperationCompleted
            End If
            Me.InvokeAsync("mpSaveSMSHistory", New Object() {RegNo, MobileNo, SMSText, SMSFrom, FromComputer, OperatorName, mobgroup}, Me.mpSaveSMSHistoryOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Signals completion of mpSaveSMSHistory with AsyncCompletedEventArgs, since there is no
        ''' return value.
        ''' </summary>
        Private Sub OnmpSaveSMSHistoryOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpSaveSMSHistoryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpSaveSMSHistoryCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with four strings in the order tablename, constr, colname, orderby,
        ''' returning the server's string reply. mpReturnLicDetails uses the same first four and
        ''' adds licno.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpReturnTableDetailsColWise", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpReturnTableDetailsColWise(ByVal tablename As String, ByVal constr As String, ByVal colname As String, ByVal orderby As String) As String
            Dim results() As Object = Me.Invoke("mpReturnTableDetailsColWise", New Object() {tablename, constr, colname, orderby})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpReturnTableDetailsColWiseAsync(ByVal tablename As String, ByVal constr As String, ByVal colname As String, ByVal orderby As String)
            Me.mpReturnTableDetailsColWiseAsync(tablename, constr, colname, orderby, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpReturnTableDetailsColWise, keeping the tablename, constr, colname,
        ''' orderby order.
        ''' </summary>
        Public Overloads Sub mpReturnTableDetailsColWiseAsync(ByVal tablename As String, ByVal constr As String, ByVal colname As String, ByVal orderby As String, ByVal userState As Object)
            If (Me.mpReturnTableDetailsColWiseOperationCompleted Is Nothing) Then
                Me.mpReturnTableDetailsColWiseOperationCompleted = AddressOf Me.OnmpReturnTableDetailsColWiseOperationCompleted
            End If
            Me.InvokeAsync("mpReturnTableDetailsColWise", New Object() {tablename, constr, colname, orderby}, Me.mpReturnTableDetailsColWiseOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpReturnTableDetailsColWiseCompleted with the result once the call ends, if
        ''' anyone listens.
        ''' </summary>
        Private Sub OnmpReturnTableDetailsColWiseOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpReturnTableDetailsColWiseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpReturnTableDetailsColWiseCompleted(Me, New mpReturnTableDetailsColWiseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with username and constr, returning the server's string reply.
        ''' mpReturnOperatorStatus and mpCreatePathForUpload take the same two arguments.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpOpActiveStatus", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpOpActiveStatus(ByVal username As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpOpActiveStatus", New Object() {username, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpOpActiveStatusAsync(ByVal username As String, ByVal constr As String)
            Me.mpOpActiveStatusAsync(username, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpOpActiveStatus, creating its completion delegate once.
        ''' </summary>
        Public Overloads Sub mpOpActiveStatusAsync(ByVal username As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpOpActiveStatusOperationCompleted Is Nothing) Then
                Me.mpOpActiveStatusOperationCompleted = AddressOf Me.OnmpOpActiveStatusOperationCompleted
            End If
            Me.InvokeAsync("mpOpActiveStatus", New Object() {username, constr}, Me.mpOpActiveStatusOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the mpOpActiveStatus outcome to subscribers of its Completed event.
        ''' </summary>
        Private Sub OnmpOpActiveStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpOpActiveStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpOpActiveStatusCompleted(Me, New mpOpActiveStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with five strings: the four of mpReturnTableDetailsColWise followed by
        ''' licno. The server receives each by element position, so licno must stay last.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpReturnLicDetails", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpReturnLicDetails(ByVal tablename As String, ByVal constr As String, ByVal colname As String, ByVal orderby As String, ByVal licno As String) As String
            Dim results() As Object = Me.Invoke("mpReturnLicDetails", New Object() {tablename, constr, colname, orderby, licno})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpReturnLicDetailsAsync(ByVal tablename As String, ByVal constr As String, ByVal colname As String, ByVal orderby As String, ByVal licno As String)
            Me.mpReturnLicDetailsAsync(tablename, constr, colname, orderby, licno, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpReturnLicDetails with licno last, matching the blocking method.
        ''' </summary>
        Public Overloads Sub mpReturnLicDetailsAsync(ByVal tablename As String, ByVal constr As String, ByVal colname As String, ByVal orderby As String, ByVal licno As String, ByVal userState As Object)
            If (Me.mpReturnLicDetailsOperationCompleted Is Nothing) Then
                Me.mpReturnLicDetailsOperationCompleted = AddressOf Me.OnmpReturnLicDetailsOperationCompleted
            End If
            Me.InvokeAsync("mpReturnLicDetails", New Object() {tablename, constr, colname, orderby, licno}, Me.mpReturnLicDetailsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpReturnLicDetailsCompleted with the finished call's data when handlers are
        ''' attached.
        ''' </summary>
        Private Sub OnmpReturnLicDetailsOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpReturnLicDetailsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpReturnLicDetailsCompleted(Me, New mpReturnLicDetailsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call that takes constr first and the ddetails payload second, the reverse of
        ''' operations such as mpOpActiveStatus where constr follows the other argument. The whole
        ''' payload string is sent in one request body. mpUploadClientCollection has the same shape.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpUploadClientDetails", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpUploadClientDetails(ByVal constr As String, ByVal ddetails As String) As String
            Dim results() As Object = Me.Invoke("mpUploadClientDetails", New Object() {constr, ddetails})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpUploadClientDetailsAsync(ByVal constr As String, ByVal ddetails As String)
            Me.mpUploadClientDetailsAsync(constr, ddetails, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpUploadClientDetails. A large ddetails payload is serialized once
        ''' when the request is sent.
        ''' </summary>
        Public Overloads Sub mpUploadClientDetailsAsync(ByVal constr As String, ByVal ddetails As String, ByVal userState As Object)
            If (Me.mpUploadClientDetailsOperationCompleted Is Nothing) Then
                Me.mpUploadClientDetailsOperationCompleted = AddressOf Me.OnmpUploadClientDetailsOperationCompleted
            End If
            Me.InvokeAsync("mpUploadClientDetails", New Object() {constr, ddetails}, Me.mpUploadClientDetailsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Delivers the mpUploadClientDetails result through its Completed event when subscribers
        ''' exist.
        ''' </summary>
        Private Sub OnmpUploadClientDetailsOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpUploadClientDetailsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpUploadClientDetailsCompleted(Me, New mpUploadClientDetailsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with the same constr, ddetails order as mpUploadClientDetails, sent to the
        ''' mpUploadClientCollection operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpUploadClientCollection", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpUploadClientCollection(ByVal constr As String, ByVal ddetails As String) As String
            Dim results() As Object = Me.Invoke("mpUploadClientCollection", New Object() {constr, ddetails})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpUploadClientCollectionAsync(ByVal constr As String, ByVal ddetails As String)
            Me.mpUploadClientCollectionAsync(constr, ddetails, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts mpUploadClientCollection in the background with constr first.
        ''' </summary>
        Public Overloads Sub mpUploadClientCollectionAsync(ByVal constr As String, ByVal ddetails As String, ByVal userState As Object)
            If (Me.mpUploadClientCollectionOperationCompleted Is Nothing) Then
                Me.mpUploadClientCollectionOperationCompleted = AddressOf Me.OnmpUploadClientCollectionOperationCompleted
            End If
            Me.InvokeAsync("mpUploadClientCollection", New Object() {constr, ddetails}, Me.mpUploadClientCollectionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpUploadClientCollectionCompleted with the finished call's data.
        ''' </summary>
        Private Sub OnmpUploadClientCollectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpUploadClientCollectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpUploadClientCollectionCompleted(Me, New mpUploadClientCollectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with constr, ddetails and ddetailsdet in that order. Both payload strings
        ''' travel in the same request, so the server receives them together in a single call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpUploadDCR", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpUploadDCR(ByVal constr As String, ByVal ddetails As String, ByVal ddetailsdet As String) As String
            Dim results() As Object = Me.Invoke("mpUploadDCR", New Object() {constr, ddetails, ddetailsdet})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpUploadDCRAsync(ByVal constr As String, ByVal ddetails As String, ByVal ddetailsdet As String)
            Me.mpUploadDCRAsync(constr, ddetails, ddetailsdet, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpUploadDCR, with the three arguments in the same order as the
        ''' blocking method.
        ''' </summary>
        Public Overloads Sub mpUploadDCRAsync(ByVal constr As String, ByVal ddetails As String, ByVal ddetailsdet As String, ByVal userState As Object)
            If (Me.mpUploadDCROperationCompleted Is Nothing) Then
                Me.mpUploadDCROperationCompleted = AddressOf Me.OnmpUploadDCROperationCompleted
            End If
            Me.InvokeAsync("mpUploadDCR", New Object() {constr, ddetails, ddetailsdet}, Me.mpUploadDCROperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the mpUploadDCR outcome to subscribers of mpUploadDCRCompleted.
        ''' </summary>
        Private Sub OnmpUploadDCROperationCompleted(ByVal arg As Object)
            If (Not (Me.mpUploadDCRCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpUploadDCRCompleted(Me, New mpUploadDCRCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call that sends username, imgname and the file content imgstr as one string
        ''' inside the SOAP body. The whole upload is a single request, so the inherited Timeout,
        ''' 100 seconds unless changed, covers sending the content and waiting for the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpUploadFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpUploadFile(ByVal username As String, ByVal imgname As String, ByVal imgstr As String) As String
            Dim results() As Object = Me.Invoke("mpUploadFile", New Object() {username, imgname, imgstr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpUploadFileAsync(ByVal username As String, ByVal imgname As String, ByVal imgstr As String)
            Me.mpUploadFileAsync(username, imgname, imgstr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpUploadFile. The caller's thread is freed while the content is sent,
        ''' and the reply arrives through mpUploadFileCompleted.
        ''' </summary>
        Public Overloads Sub mpUploadFileAsync(ByVal username As String, ByVal imgname As String, ByVal imgstr As String, ByVal userState As Object)
            If (Me.mpUploadFileOperationCompleted Is Nothing) Then
                Me.mpUploadFileOperationCompleted = AddressOf Me.OnmpUploadFileOperationCompleted
            End If
            Me.InvokeAsync("mpUploadFile", New Object() {username, imgname, imgstr}, Me.mpUploadFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpUploadFileCompleted with the finished upload's result when handlers are
        ''' attached.
        ''' </summary>
        Private Sub OnmpUploadFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpUploadFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpUploadFileCompleted(Me, New mpUploadFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with seven strings, from username to compname, in signature order. It
        ''' returns the raw deserialized Object rather than a String. CType to Object performs no
        ''' conversion, so callers must inspect or cast the value themselves.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpSaveOTPInfo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpSaveOTPInfo(ByVal username As String, ByVal FirmName As String, ByVal licno As String, ByVal verificationcode As String, ByVal verDateTime As String, ByVal GeneratedOTP As String, ByVal compname As String) As Object
            ' The array order (username, FirmName, licno, verificationcode, verDateTime,
            ' GeneratedOTP, compname) must match the signature exactly. All seven are strings, so
            ' a swap would still compile.
            Dim results() As Object = Me.Invoke("mpSaveOTPInfo", New Object() {username, FirmName, licno, verificationcode, verDateTime, GeneratedOTP, compname})
            Return CType(results(0),Object)
        End Function
        
        Public Overloads Sub mpSaveOTPInfoAsync(ByVal username As String, ByVal FirmName As String, ByVal licno As String, ByVal verificationcode As String, ByVal verDateTime As String, ByVal GeneratedOTP As String, ByVal compname As String)
            Me.mpSaveOTPInfoAsync(username, FirmName, licno, verificationcode, verDateTime, GeneratedOTP, compname, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpSaveOTPInfo with the seven arguments followed by userState.
        ''' </summary>
        Public Overloads Sub mpSaveOTPInfoAsync(ByVal username As String, ByVal FirmName As String, ByVal licno As String, ByVal verificationcode As String, ByVal verDateTime As String, ByVal GeneratedOTP As String, ByVal compname As String, ByVal userState As Object)
            If (Me.mpSaveOTPInfoOperationCompleted Is Nothing) Then
                Me.mpSaveOTPInfoOperationCompleted = AddressOf Me.OnmpSaveOTPInfoOperationCompleted
            End If
            Me.InvokeAsync("mpSaveOTPInfo", New Object() {username, FirmName, licno, verificationcode, verDateTime, GeneratedOTP, compname}, Me.mpSaveOTPInfoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpSaveOTPInfoCompleted, passing the untyped result inside
        ''' mpSaveOTPInfoCompletedEventArgs.
        ''' </summary>
        Private Sub OnmpSaveOTPInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpSaveOTPInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpSaveOTPInfoCompleted(Me, New mpSaveOTPInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with username then constr, returning the server's string reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpReturnOperatorStatus", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpReturnOperatorStatus(ByVal username As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpReturnOperatorStatus", New Object() {username, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpReturnOperatorStatusAsync(ByVal username As String, ByVal constr As String)
            Me.mpReturnOperatorStatusAsync(username, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpReturnOperatorStatus, creating its completion delegate on first
        ''' use.
        ''' </summary>
        Public Overloads Sub mpReturnOperatorStatusAsync(ByVal username As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpReturnOperatorStatusOperationCompleted Is Nothing) Then
                Me.mpReturnOperatorStatusOperationCompleted = AddressOf Me.OnmpReturnOperatorStatusOperationCompleted
            End If
            Me.InvokeAsync("mpReturnOperatorStatus", New Object() {username, constr}, Me.mpReturnOperatorStatusOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the mpReturnOperatorStatus outcome when someone subscribed.
        ''' </summary>
        Private Sub OnmpReturnOperatorStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpReturnOperatorStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpReturnOperatorStatusCompleted(Me, New mpReturnOperatorStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with username then constr, sent to the mpCreatePathForUpload operation.
        ''' The string it returns comes straight from the server without any processing on this
        ''' side.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpCreatePathForUpload", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpCreatePathForUpload(ByVal username As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpCreatePathForUpload", New Object() {username, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpCreatePathForUploadAsync(ByVal username As String, ByVal constr As String)
            Me.mpCreatePathForUploadAsync(username, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpCreatePathForUpload.
        ''' </summary>
        Public Overloads Sub mpCreatePathForUploadAsync(ByVal username As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpCreatePathForUploadOperationCompleted Is Nothing) Then
                Me.mpCreatePathForUploadOperationCompleted = AddressOf Me.OnmpCreatePathForUploadOperationCompleted
            End If
            Me.InvokeAsync("mpCreatePathForUpload", New Object() {username, constr}, Me.mpCreatePathForUploadOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpCreatePathForUploadCompleted with the server's reply.
        ''' </summary>
        Private Sub OnmpCreatePathForUploadOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpCreatePathForUploadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpCreatePathForUploadCompleted(Me, New mpCreatePathForUploadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call whose argument order is uploadstr, dirpath, filename. That differs from
        ''' mpUploadFile, where the name comes before the content, so the two cannot share calling
        ''' code without reordering.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpUploadFileAndroid", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpUploadFileAndroid(ByVal uploadstr As String, ByVal dirpath As String, ByVal filename As String) As String
            Dim results() As Object = Me.Invoke("mpUploadFileAndroid", New Object() {uploadstr, dirpath, filename})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpUploadFileAndroidAsync(ByVal uploadstr As String, ByVal dirpath As String, ByVal filename As String)
            Me.mpUploadFileAndroidAsync(uploadstr, dirpath, filename, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpUploadFileAndroid, with the content string first as in the blocking
        ''' method.
        ''' </summary>
        Public Overloads Sub mpUploadFileAndroidAsync(ByVal uploadstr As String, ByVal dirpath As String, ByVal filename As String, ByVal userState As Object)
            If (Me.mpUploadFileAndroidOperationCompleted Is Nothing) Then
                Me.mpUploadFileAndroidOperationCompleted = AddressOf Me.OnmpUploadFileAndroidOperationCompleted
            End If
            Me.InvokeAsync("mpUploadFileAndroid", New Object() {uploadstr, dirpath, filename}, Me.mpUploadFileAndroidOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Delivers the mpUploadFileAndroid result to subscribers of its Completed event.
        ''' </summary>
        Private Sub OnmpUploadFileAndroidOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpUploadFileAndroidCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpUploadFileAndroidCompleted(Me, New mpUploadFileAndroidCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call that sends a string named str followed by constr and returns the server's
        ''' string reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpCreateFieldAndTable", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpCreateFieldAndTable(ByVal str As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpCreateFieldAndTable", New Object() {str, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpCreateFieldAndTableAsync(ByVal str As String, ByVal constr As String)
            Me.mpCreateFieldAndTableAsync(str, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpCreateFieldAndTable, keeping str before constr.
        ''' </summary>
        Public Overloads Sub mpCreateFieldAndTableAsync(ByVal str As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpCreateFieldAndTableOperationCompleted Is Nothing) Then
                Me.mpCreateFieldAndTableOperationCompleted = AddressOf Me.OnmpCreateFieldAndTableOperationCompleted
            End If
            Me.InvokeAsync("mpCreateFieldAndTable", New Object() {str, constr}, Me.mpCreateFieldAndTableOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpCreateFieldAndTableCompleted once the call ends, if handlers exist.
        ''' </summary>
        Private Sub OnmpCreateFieldAndTableOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpCreateFieldAndTableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpCreateFieldAndTableCompleted(Me, New mpCreateFieldAndTableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with username and msg. The method name is spelled mpVefifyUserAndSendOTP,
        ''' and it must stay spelled that way in both places because the server matches the
        ''' operation name and SOAPAction exactly.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpVefifyUserAndSendOTP", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpVefifyUserAndSendOTP(ByVal username As String, ByVal msg As String) As String
            Dim results() As Object = Me.Invoke("mpVefifyUserAndSendOTP", New Object() {username, msg})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpVefifyUserAndSendOTPAsync(ByVal username As String, ByVal msg As String)
            Me.mpVefifyUserAndSendOTPAsync(username, msg, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpVefifyUserAndSendOTP, using the same spelled operation name.
        ''' </summary>
        Public Overloads Sub mpVefifyUserAndSendOTPAsync(ByVal username As String, ByVal msg As String, ByVal userState As Object)
            If (Me.mpVefifyUserAndSendOTPOperationCompleted Is Nothing) Then
                Me.mpVefifyUserAndSendOTPOperationCompleted = AddressOf Me.OnmpVefifyUserAndSendOTPOperationCompleted
            End If
            Me.InvokeAsync("mpVefifyUserAndSendOTP", New Object() {username, msg}, Me.mpVefifyUserAndSendOTPOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the mpVefifyUserAndSendOTP outcome to its subscribers.
        ''' </summary>
        Private Sub OnmpVefifyUserAndSendOTPOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpVefifyUserAndSendOTPCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpVefifyUserAndSendOTPCompleted(Me, New mpVefifyUserAndSendOTPCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with tablename, constr and orderby. Unlike mpReturnTableDetailsColWise
        ''' there is no colname, so orderby moves to third place.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpReturnTableDetailsColWiseAll", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpReturnTableDetailsColWiseAll(ByVal tablename As String, ByVal constr As String, ByVal orderby As String) As String
            Dim results() As Object = Me.Invoke("mpReturnTableDetailsColWiseAll", New Object() {tablename, constr, orderby})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpReturnTableDetailsColWiseAllAsync(ByVal tablename As String, ByVal constr As String, ByVal orderby As String)
            Me.mpReturnTableDetailsColWiseAllAsync(tablename, constr, orderby, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpReturnTableDetailsColWiseAll with the three-argument order.
        ''' </summary>
        Public Overloads Sub mpReturnTableDetailsColWiseAllAsync(ByVal tablename As String, ByVal constr As String, ByVal orderby As String, ByVal userState As Object)
            If (Me.mpReturnTableDetailsColWiseAllOperationCompleted Is Nothing) Then
                Me.mpReturnTableDetailsColWiseAllOperationCompleted = AddressOf Me.OnmpReturnTableDetailsColWiseAllOperationCompleted
            End If
            Me.InvokeAsync("mpReturnTableDetailsColWiseAll", New Object() {tablename, constr, orderby}, Me.mpReturnTableDetailsColWiseAllOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpReturnTableDetailsColWiseAllCompleted with the finished call's data.
        ''' </summary>
        Private Sub OnmpReturnTableDetailsColWiseAllOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpReturnTableDetailsColWiseAllCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpReturnTableDetailsColWiseAllCompleted(Me, New mpReturnTableDetailsColWiseAllCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with tablename, username and orderby. The second argument is username
        ''' where mpReturnTableDetailsColWiseAll has constr, so the two three-argument calls are not
        ''' interchangeable.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpReturnOperatorDetailsColWiseAll", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpReturnOperatorDetailsColWiseAll(ByVal tablename As String, ByVal username As String, ByVal orderby As String) As String
            Dim results() As Object = Me.Invoke("mpReturnOperatorDetailsColWiseAll", New Object() {tablename, username, orderby})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpReturnOperatorDetailsColWiseAllAsync(ByVal tablename As String, ByVal username As String, ByVal orderby As String)
            Me.mpReturnOperatorDetailsColWiseAllAsync(tablename, username, orderby, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpReturnOperatorDetailsColWiseAll, creating its completion delegate
        ''' once.
        ''' </summary>
        Public Overloads Sub mpReturnOperatorDetailsColWiseAllAsync(ByVal tablename As String, ByVal username As String, ByVal orderby As String, ByVal userState As Object)
            If (Me.mpReturnOperatorDetailsColWiseAllOperationCompleted Is Nothing) Then
                Me.mpReturnOperatorDetailsColWiseAllOperationCompleted = AddressOf Me.OnmpReturnOperatorDetailsColWiseAllOperationCompleted
            End If
            Me.InvokeAsync("mpReturnOperatorDetailsColWiseAll", New Object() {tablename, username, orderby}, Me.mpReturnOperatorDetailsColWiseAllOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the outcome of mpReturnOperatorDetailsColWiseAll to its event subscribers.
        ''' </summary>
        Private Sub OnmpReturnOperatorDetailsColWiseAllOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpReturnOperatorDetailsColWiseAllCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpReturnOperatorDetailsColWiseAllCompleted(Me, New mpReturnOperatorDetailsColWiseAllCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking one-argument call that sends username and returns the server's string reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpReturnOperatorMobile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpReturnOperatorMobile(ByVal username As String) As String
            Dim results() As Object = Me.Invoke("mpReturnOperatorMobile", New Object() {username})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpReturnOperatorMobileAsync(ByVal username As String)
            Me.mpReturnOperatorMobileAsync(username, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpReturnOperatorMobile.
        ''' </summary>
        Public Overloads Sub mpReturnOperatorMobileAsync(ByVal username As String, ByVal userState As Object)
            If (Me.mpReturnOperatorMobileOperationCompleted Is Nothing) Then
                Me.mpReturnOperatorMobileOperationCompleted = AddressOf Me.OnmpReturnOperatorMobileOperationCompleted
            End If
            Me.InvokeAsync("mpReturnOperatorMobile", New Object() {username}, Me.mpReturnOperatorMobileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpReturnOperatorMobileCompleted when the call ends and handlers are attached.
        ''' </summary>
        Private Sub OnmpReturnOperatorMobileOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpReturnOperatorMobileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpReturnOperatorMobileCompleted(Me, New mpReturnOperatorMobileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with username, defaultsim1no and deviceid, returning the server's string
        ''' reply. All three are strings, so their order is checked only by position.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpUpdateDefaultSimMobNoAndOtherInfo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpUpdateDefaultSimMobNoAndOtherInfo(ByVal username As String, ByVal defaultsim1no As String, ByVal deviceid As String) As String
            Dim results() As Object = Me.Invoke("mpUpdateDefaultSimMobNoAndOtherInfo", New Object() {username, defaultsim1no, deviceid})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpUpdateDefaultSimMobNoAndOtherInfoAsync(ByVal username As String, ByVal defaultsim1no As String, ByVal deviceid As String)
            Me.mpUpdateDefaultSimMobNoAndOtherInfoAsync(username, defaultsim1no, deviceid, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpUpdateDefaultSimMobNoAndOtherInfo with the same argument order.
        ''' </summary>
        Public Overloads Sub mpUpdateDefaultSimMobNoAndOtherInfoAsync(ByVal username As String, ByVal defaultsim1no As String, ByVal deviceid As String, ByVal userState As Object)
            If (Me.mpUpdateDefaultSimMobNoAndOtherInfoOperationCompleted Is Nothing) Then
                Me.mpUpdateDefaultSimMobNoAndOtherInfoOperationCompleted = AddressOf Me.OnmpUpdateDefaultSimMobNoAndOtherInfoOperationCompleted
            End If
            Me.InvokeAsync("mpUpdateDefaultSimMobNoAndOtherInfo", New Object() {username, defaultsim1no, deviceid}, Me.mpUpdateDefaultSimMobNoAndOtherInfoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Delivers the result of mpUpdateDefaultSimMobNoAndOtherInfo through its Completed event.
        ''' </summary>
        Private Sub OnmpUpdateDefaultSimMobNoAndOtherInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpUpdateDefaultSimMobNoAndOtherInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpUpdateDefaultSimMobNoAndOtherInfoCompleted(Me, New mpUpdateDefaultSimMobNoAndOtherInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with tablename, username, orderby and constr, with constr last here. That
        ''' differs from mpReturnTableDetailsColWise, where constr is second.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpCheckPartyLogin", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpCheckPartyLogin(ByVal tablename As String, ByVal username As String, ByVal orderby As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpCheckPartyLogin", New Object() {tablename, username, orderby, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpCheckPartyLoginAsync(ByVal tablename As String, ByVal username As String, ByVal orderby As String, ByVal constr As String)
            Me.mpCheckPartyLoginAsync(tablename, username, orderby, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpCheckPartyLogin, keeping constr in fourth place.
        ''' </summary>
        Public Overloads Sub mpCheckPartyLoginAsync(ByVal tablename As String, ByVal username As String, ByVal orderby As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpCheckPartyLoginOperationCompleted Is Nothing) Then
                Me.mpCheckPartyLoginOperationCompleted = AddressOf Me.OnmpCheckPartyLoginOperationCompleted
            End If
            Me.InvokeAsync("mpCheckPartyLogin", New Object() {tablename, username, orderby, constr}, Me.mpCheckPartyLoginOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpCheckPartyLoginCompleted with the server's reply when there are subscribers.
        ''' </summary>
        Private Sub OnmpCheckPartyLoginOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpCheckPartyLoginCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpCheckPartyLoginCompleted(Me, New mpCheckPartyLoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with six strings: tablename, colname, username, password, orderby, constr.
        ''' It has the longest argument list among the String-returning operations, so positional
        ''' mistakes are easiest to make here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpReturnTableDetailsPartyLoginCol", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpReturnTableDetailsPartyLoginCol(ByVal tablename As String, ByVal colname As String, ByVal username As String, ByVal password As String, ByVal orderby As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpReturnTableDetailsPartyLoginCol", New Object() {tablename, colname, username, password, orderby, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpReturnTableDetailsPartyLoginColAsync(ByVal tablename As String, ByVal colname As String, ByVal username As String, ByVal password As String, ByVal orderby As String, ByVal constr As String)
            Me.mpReturnTableDetailsPartyLoginColAsync(tablename, colname, username, password, orderby, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpReturnTableDetailsPartyLoginCol, with the six arguments and then
        ''' userState.
        ''' </summary>
        Public Overloads Sub mpReturnTableDetailsPartyLoginColAsync(ByVal tablename As String, ByVal colname As String, ByVal username As String, ByVal password As String, ByVal orderby As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpReturnTableDetailsPartyLoginColOperationCompleted Is Nothing) Then
                Me.mpReturnTableDetailsPartyLoginColOperationCompleted = AddressOf Me.OnmpReturnTableDetailsPartyLoginColOperationCompleted
            End If
            Me.InvokeAsync("mpReturnTableDetailsPartyLoginCol", New Object() {tablename, colname, username, password, orderby, constr}, Me.mpReturnTableDetailsPartyLoginColOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the outcome of mpReturnTableDetailsPartyLoginCol to its subscribers.
        ''' </summary>
        Private Sub OnmpReturnTableDetailsPartyLoginColOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpReturnTableDetailsPartyLoginColCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpReturnTableDetailsPartyLoginColCompleted(Me, New mpReturnTableDetailsPartyLoginColCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with username, appslogin, deviceid and constr, returning the server's
        ''' string reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpUpdateLoginStatus", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpUpdateLoginStatus(ByVal username As String, ByVal appslogin As String, ByVal deviceid As String, ByVal constr As String) As String
            Dim results() As Object = Me.Invoke("mpUpdateLoginStatus", New Object() {username, appslogin, deviceid, constr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpUpdateLoginStatusAsync(ByVal username As String, ByVal appslogin As String, ByVal deviceid As String, ByVal constr As String)
            Me.mpUpdateLoginStatusAsync(username, appslogin, deviceid, constr, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpUpdateLoginStatus, creating its completion delegate on first use.
        ''' </summary>
        Public Overloads Sub mpUpdateLoginStatusAsync(ByVal username As String, ByVal appslogin As String, ByVal deviceid As String, ByVal constr As String, ByVal userState As Object)
            If (Me.mpUpdateLoginStatusOperationCompleted Is Nothing) Then
                Me.mpUpdateLoginStatusOperationCompleted = AddressOf Me.OnmpUpdateLoginStatusOperationCompleted
            End If
            Me.InvokeAsync("mpUpdateLoginStatus", New Object() {username, appslogin, deviceid, constr}, Me.mpUpdateLoginStatusOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises mpUpdateLoginStatusCompleted with the finished call's data.
        ''' </summary>
        Private Sub OnmpUpdateLoginStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpUpdateLoginStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpUpdateLoginStatusCompleted(Me, New mpUpdateLoginStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call with username, appslogin, deviceid and defaultsim1no. It keeps
        ''' mpUpdateLoginStatus's first three arguments but replaces constr with defaultsim1no in
        ''' the last place.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mpUpdateLoginStatusWithDefaultSim1No", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mpUpdateLoginStatusWithDefaultSim1No(ByVal username As String, ByVal appslogin As String, ByVal deviceid As String, ByVal defaultsim1no As String) As String
            Dim results() As Object = Me.Invoke("mpUpdateLoginStatusWithDefaultSim1No", New Object() {username, appslogin, deviceid, defaultsim1no})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mpUpdateLoginStatusWithDefaultSim1NoAsync(ByVal username As String, ByVal appslogin As String, ByVal deviceid As String, ByVal defaultsim1no As String)
            Me.mpUpdateLoginStatusWithDefaultSim1NoAsync(username, appslogin, deviceid, defaultsim1no, Nothing)
        End Sub
        
        ''' <summary>
        ''' Background form of mpUpdateLoginStatusWithDefaultSim1No with the same four-argument
        ''' order.
        ''' </summary>
        Public Overloads Sub mpUpdateLoginStatusWithDefaultSim1NoAsync(ByVal username As String, ByVal appslogin As String, ByVal deviceid As String, ByVal defaultsim1no As String, ByVal userState As Object)
            If (Me.mpUpdateLoginStatusWithDefaultSim1NoOperationCompleted Is Nothing) Then
                Me.mpUpdateLoginStatusWithDefaultSim1NoOperationCompleted = AddressOf Me.OnmpUpdateLoginStatusWithDefaultSim1NoOperationCompleted
            End If
            Me.InvokeAsync("mpUpdateLoginStatusWithDefaultSim1No", New Object() {username, appslogin, deviceid, defaultsim1no}, Me.mpUpdateLoginStatusWithDefaultSim1NoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Delivers the outcome of mpUpdateLoginStatusWithDefaultSim1No through its Completed event
        ''' when handlers exist.
        ''' </summary>
        Private Sub OnmpUpdateLoginStatusWithDefaultSim1NoOperationCompleted(ByVal arg As Object)
            If (Not (Me.mpUpdateLoginStatusWithDefaultSim1NoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mpUpdateLoginStatusWithDefaultSim1NoCompleted(Me, New mpUpdateLoginStatusWithDefaultSim1NoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Exposes the base cancellation unchanged. It cancels the pending asynchronous call that
        ''' was started with this same userState, and that call's Completed event then reports
        ''' Cancelled as True. Blocking calls are not affected.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as a local development endpoint. The constructor and the
        ''' Url setter both use the answer to manage UseDefaultCredentials.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing and the String.Empty instance return False before any parsing, so an unset
            ' URL never counts as local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Parsing requires an absolute URI. A relative or malformed string throws
            ' UriFormatException, which then surfaces from the constructor or from the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Only a host of localhost, compared without regard to case, on port 1024 or higher
            ' counts as local. Example: localhost on port 8080 returns True. Localhost on the
            ' default HTTP port 80 returns False. A numeric loopback address or the machine's own
            ' name also returns False, because only the host text is compared.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
