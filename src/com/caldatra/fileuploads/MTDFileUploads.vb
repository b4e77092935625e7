' SOAP-over-HTTP client proxy for a web service with several upload operations, each sending
' DeveloperID, UserID, Password and a byte array, plus one operation that returns a
' user-information string. Each operation has a blocking method that calls Invoke, and a pair of
' Async methods that call InvokeAsync with a lazily cached callback; that callback raises a
' matching Completed event when a handler is attached. The request and response hooks record the
' last request URI, HTTP status and response headers, with sensitive headers masked, into
' per-instance fields read through three diagnostic properties. The endpoint comes from
' application settings, and the Url and UseDefaultCredentials properties together decide whether
' default credentials stay on when the endpoint leaves a local host.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.caldatra.fileuploads
    
    ''' <summary>
    ''' The binding name ties every SoapDocumentMethod below to the MTDFileUploadsSoap binding.
    ''' SoapHttpClientProtocol supplies Invoke, InvokeAsync, Url and the request and response hooks
    ''' overridden here. DebuggerStepThrough makes the debugger step over this class's code when
    ''' stepping into its calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MTDFileUploadsSoap", [Namespace]:="http://caldatra.com/")>  _
    Public Class MTDFileUploads
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Holds the URI of the most recent request. It stays empty until GetWebRequest first runs,
        ''' and each later request on this instance overwrites it.
        ''' </summary>
        Private diagnosticRequestUri As String = ""
        
        ''' <summary>
        ''' Keeps this placeholder until a response or a WebException reaches
        ''' CaptureResponseMetadata. After that it holds either "code description" for HTTP or a
        ''' response type name.
        ''' </summary>
        Private diagnosticStatus As String = "<not received>"
        
        Private diagnosticResponseHeaders As String = "<none>"
        
        ''' <summary>
        ''' Each OperationCompleted field stays Nothing until the first Async call of its operation
        ''' creates the delegate. Later calls reuse that same delegate, so only one is ever made per
        ''' operation per instance.
        ''' </summary>
        Private FileUpload2010PatchOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FileUpload2010Patch1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private FileUpload2010Patch2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private FileUpload2010PatchOnlyForEDXHUBOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FileUploadDDPOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FileUploadDDP1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private FileUploadDDP_AppendOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UserInformationOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller has assigned UseDefaultCredentials, or when the constructor saw a
        ''' non-local endpoint. The Url setter only switches default credentials off when this is
        ''' False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' All three diagnostic properties return whatever the latest request on this instance
        ''' left. Read them right after the call whose outcome you need, before starting another.
        ''' </summary>
        Public ReadOnly Property DiagnosticRequestUriValue() As String
            Get
                Return Me.diagnosticRequestUri
            End Get
        End Property
        
        Public ReadOnly Property DiagnosticStatusValue() As String
            Get
                Return Me.diagnosticStatus
            End Get
        End Property
        
        Public ReadOnly Property DiagnosticResponseHeadersValue() As String
            Get
                Return Me.diagnosticResponseHeaders
            End Get
        End Property
        
        ''' <summary>
        ''' This hook runs before the base class builds the request, so the URI is captured even if
        ''' sending later fails. A Nothing uri is recorded as an empty string.
        ''' </summary>
        Protected Overrides Function GetWebRequest(ByVal uri As Uri) As System.Net.WebRequest
            Me.diagnosticRequestUri = CType(If(uri Is Nothing, "", uri.ToString()), String)
            Return MyBase.GetWebRequest(uri)
        End Function
        
        ''' <summary>
        ''' A WebException, such as an HTTP 500 carrying a SOAP fault, can still carry the server's
        ''' response in ex.Response, so status and headers are captured before the bare Throw
        ''' rethrows with the stack intact. Exceptions of any other type propagate without updating
        ''' the status and header fields.
        ''' </summary>
        Protected Overrides Function GetWebResponse(ByVal request As System.Net.WebRequest) As System.Net.WebResponse
            Try
                Dim response As System.Net.WebResponse = MyBase.GetWebResponse(request)
                Me.CaptureResponseMetadata(response)
                Return response
            Catch ex As System.Net.WebException
                Me.CaptureResponseMetadata(ex.Response)
                Throw
            End Try
        End Function
        
        ''' <summary>
        ''' Called with ex.Response on failure, which is Nothing when no response arrived at all,
        ''' for example a connection failure. Both fields then get placeholders so no values from an
        ''' earlier request linger.
        ''' </summary>
        Private Sub CaptureResponseMetadata(ByVal response As System.Net.WebResponse)
            If (response Is Nothing) Then
                Me.diagnosticStatus = "<empty response>"
                Me.diagnosticResponseHeaders = "<none>"
                Return
            End If
            ' For HTTP the status becomes the numeric code and reason, e.g. StatusCode 200 with
            ' description OK gives "200 OK".
            Dim httpResponse As System.Net.HttpWebResponse = TryCast(response, System.Net.HttpWebResponse)
            If (Not (httpResponse) Is Nothing) Then
                Me.diagnosticStatus = CType((CType(httpResponse.StatusCode, Integer).ToString() & (" " & httpResponse.StatusDescription)), String)
            Else
                ' A WebResponse that is not HTTP has no status code, so its full type name is
                ' stored instead.
                Me.diagnosticStatus = response.GetType().FullName
            End If
            Dim headers As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)()
            Dim headerName As String
            ' Each header appears once; when a header has several values, indexing by name returns
            ' them as one comma-joined string.
            For Each headerName In response.Headers.AllKeys
                Dim headerValue As String = response.Headers(headerName)
                If MTDFileUploads.IsSensitiveHeader(headerName) Then
                    headerValue = "<redacted>"
                End If
                headers.Add((headerName & ("=" & headerValue)))
            Next
            Me.diagnosticResponseHeaders = If((headers.Count = 0), "<none>", String.Join("; ", headers.ToArray()))
        End Sub
        
        ''' <summary>
        ''' Null or blank names are never treated as sensitive. Every other name is checked by
        ''' case-insensitive substring, so the match is broad by design of the four tests below.
        ''' </summary>
        Private Shared Function IsSensitiveHeader(ByVal headerName As String) As Boolean
            If String.IsNullOrWhiteSpace(headerName) Then
                Return False
            End If
            ' Examples: "Authorization" and "WWW-Authenticate" are not alike, since only the first
            ' contains "authorization"; "Set-Cookie" matches "cookie"; "X-Api-Key" matches "key";
            ' "X-Refresh-Token" matches "token"; "Content-Type" matches none and keeps its value.
            Return ((headerName.IndexOf("authorization", System.StringComparison.OrdinalIgnoreCase) >= 0  _
                        OrElse (headerName.IndexOf("cookie", System.StringComparison.OrdinalIgnoreCase) >= 0  _
                        OrElse headerName.IndexOf("token", System.StringComparison.OrdinalIgnoreCase) >= 0))  _
                        OrElse headerName.IndexOf("key", System.StringComparison.OrdinalIgnoreCase) >= 0)
        End Function
        
        ''' <summary>
        ''' The constructor reads the endpoint from settings, then decides how to treat default
        ''' credentials. A settings value that is not an absolute URI makes the Uri constructor
        ''' inside IsLocalFileSystemWebService throw out of here.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.PmsIMS_com_caldatra_fileuploads_MTDFileUploads
            ' A local endpoint gets default credentials switched on automatically.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The shadowed UseDefaultCredentials setter just marked the flag True. It is reset
                ' after that assignment so the choice counts as automatic, which lets the Url
                ' setter undo it later; swapping these two lines would pin the credentials on.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local start counts as explicit, so a later change of Url never touches
                ' UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows only hides the base member for references typed as this class. Setting Url
        ''' through a SoapHttpClientProtocol reference skips the credential logic below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The test uses the old MyBase.Url before assignment. Example: built for localhost
                ' on port 8080 with credentials on automatically, then given a remote host, all
                ' three tests pass and default credentials go off. Moving from one local port to
                ' another leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes MyBase directly so the flag stays False and the choice remains
                    ' automatic.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even of the current value, marks the setting as explicit. From then on,
        ''' Url changes leave it alone.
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
        ''' Each Completed event is raised from its OperationCompleted callback, which InvokeAsync
        ''' posts through the synchronization context of the thread that started the call.
        ''' </summary>
        Public Event FileUpload2010PatchCompleted As FileUpload2010PatchCompletedEventHandler
        
        Public Event FileUpload2010Patch1Completed As FileUpload2010Patch1CompletedEventHandler
        
        Public Event FileUpload2010Patch2Completed As FileUpload2010Patch2CompletedEventHandler
        
        Public Event FileUpload2010PatchOnlyForEDXHUBCompleted As FileUpload2010PatchOnlyForEDXHUBCompletedEventHandler
        
        Public Event FileUploadDDPCompleted As FileUploadDDPCompletedEventHandler
        
        Public Event FileUploadDDP1Completed As FileUploadDDP1CompletedEventHandler
        
        Public Event FileUploadDDP_AppendCompleted As FileUploadDDP_AppendCompletedEventHandler
        
        Public Event UserInformationCompleted As UserInformationCompletedEventHandler
        
        ''' <summary>
        ''' The plain FileUpload2010Patch overload sends four arguments. Content is serialized as
        ''' base64Binary, so the byte array travels as base64 text inside the XML body.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://caldatra.com/FileUpload2010Patch", RequestNamespace:="http://caldatra.com/", ResponseNamespace:="http://caldatra.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Sub FileUpload2010Patch(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Content() As Byte)
            ' Invoke matches this name to the attributes of the calling method and serializes the
            ' array by position. The array order must follow the parameter order, and the result
            ' array is ignored because the operation returns nothing.
            Me.Invoke("FileUpload2010Patch", New Object() {DeveloperID, UserID, Password, Content})
        End Sub
        
        Public Overloads Sub FileUpload2010PatchAsync(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte)
            Me.FileUpload2010PatchAsync(DeveloperID, UserID, Password, Content, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState passed here comes back in the Completed event args and is also what
        ''' CancelAsync uses to find this call.
        ''' </summary>
        Public Overloads Sub FileUpload2010PatchAsync(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal userState As Object)
            ' The delegate is created on first use and cached, so repeated Async calls do not
            ' allocate new callbacks.
            If (Me.FileUpload2010PatchOperationCompleted Is Nothing) Then
                Me.FileUpload2010PatchOperationCompleted = AddressOf Me.OnFileUpload2010PatchOperationCompleted
            End If
            Me.InvokeAsync("FileUpload2010Patch", New Object() {DeveloperID, UserID, Password, Content}, Me.FileUpload2010PatchOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Upload operations return no value, so only Error, Cancelled and UserState are forwarded
        ''' in a plain AsyncCompletedEventArgs.
        ''' </summary>
        Private Sub OnFileUpload2010PatchOperationCompleted(ByVal arg As Object)
            ' FileUpload2010PatchCompletedEvent is the hidden field VB creates behind the event.
            ' Checking it skips the cast and argument allocation when no handler is attached.
            If (Not (Me.FileUpload2010PatchCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FileUpload2010PatchCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This overload shares its .NET name with the others, so MessageName gives it the distinct
        ''' key FileUpload2010Patch1. Invoke below must pass that key, not the wire element name
        ''' FileUpload2010Patch_2, or the method lookup fails.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="FileUpload2010Patch1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://caldatra.com/FileUpload2010Patch_2", RequestElementName:="FileUpload2010Patch_2", RequestNamespace:="http://caldatra.com/", ResponseElementName:="FileUpload2010Patch_2Response", ResponseNamespace:="http://caldatra.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Sub FileUpload2010Patch(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Content() As Byte, ByVal App_Application_ID As Integer)
            ' Five arguments in parameter order, with App_Application_ID last.
            Me.Invoke("FileUpload2010Patch1", New Object() {DeveloperID, UserID, Password, Content, App_Application_ID})
        End Sub
        
        Public Overloads Sub FileUpload2010Patch1Async(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal App_Application_ID As Integer)
            Me.FileUpload2010Patch1Async(DeveloperID, UserID, Password, Content, App_Application_ID, Nothing)
        End Sub
        
        Public Overloads Sub FileUpload2010Patch1Async(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal App_Application_ID As Integer, ByVal userState As Object)
            If (Me.FileUpload2010Patch1OperationCompleted Is Nothing) Then
                Me.FileUpload2010Patch1OperationCompleted = AddressOf Me.OnFileUpload2010Patch1OperationCompleted
            End If
            Me.InvokeAsync("FileUpload2010Patch1", New Object() {DeveloperID, UserID, Password, Content, App_Application_ID}, Me.FileUpload2010Patch1OperationCompleted, userState)
        End Sub
        
        Private Sub OnFileUpload2010Patch1OperationCompleted(ByVal arg As Object)
            If (Not (Me.FileUpload2010Patch1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FileUpload2010Patch1Completed(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This overload uses the key FileUpload2010Patch2, and on the wire it is the
        ''' FileUpload2010PatchWithExtension element. FileExtension comes before App_Application_ID,
        ''' and the argument array below must keep that order.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="FileUpload2010Patch2"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://caldatra.com/FileUpload2010PatchWithExtension", RequestElementName:="FileUpload2010PatchWithExtension", RequestNamespace:="http://caldatra.com/", ResponseElementName:="FileUpload2010PatchWithExtensionResponse", ResponseNamespace:="http://caldatra.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Sub FileUpload2010Patch(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Content() As Byte, ByVal FileExtension As String, ByVal App_Application_ID As Integer)
            Me.Invoke("FileUpload2010Patch2", New Object() {DeveloperID, UserID, Password, Content, FileExtension, App_Application_ID})
        End Sub
        
        Public Overloads Sub FileUpload2010Patch2Async(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal FileExtension As String, ByVal App_Application_ID As Integer)
            Me.FileUpload2010Patch2Async(DeveloperID, UserID, Password, Content, FileExtension, App_Application_ID, Nothing)
        End Sub
        
        Public Overloads Sub FileUpload2010Patch2Async(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal FileExtension As String, ByVal App_Application_ID As Integer, ByVal userState As Object)
            If (Me.FileUpload2010Patch2OperationCompleted Is Nothing) Then
                Me.FileUpload2010Patch2OperationCompleted = AddressOf Me.OnFileUpload2010Patch2OperationCompleted
            End If
            Me.InvokeAsync("FileUpload2010Patch2", New Object() {DeveloperID, UserID, Password, Content, FileExtension, App_Application_ID}, Me.FileUpload2010Patch2OperationCompleted, userState)
        End Sub
        
        Private Sub OnFileUpload2010Patch2OperationCompleted(ByVal arg As Object)
            If (Not (Me.FileUpload2010Patch2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FileUpload2010Patch2Completed(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This method is not overloaded, so no MessageName is needed and the method name is the
        ''' Invoke key. It takes FileExtension but no App_Application_ID.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://caldatra.com/FileUpload2010PatchOnlyForEDXHUB", RequestNamespace:="http://caldatra.com/", ResponseNamespace:="http://caldatra.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub FileUpload2010PatchOnlyForEDXHUB(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Content() As Byte, ByVal FileExtension As String)
            Me.Invoke("FileUpload2010PatchOnlyForEDXHUB", New Object() {DeveloperID, UserID, Password, Content, FileExtension})
        End Sub
        
        Public Overloads Sub FileUpload2010PatchOnlyForEDXHUBAsync(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal FileExtension As String)
            Me.FileUpload2010PatchOnlyForEDXHUBAsync(DeveloperID, UserID, Password, Content, FileExtension, Nothing)
        End Sub
        
        Public Overloads Sub FileUpload2010PatchOnlyForEDXHUBAsync(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal FileExtension As String, ByVal userState As Object)
            If (Me.FileUpload2010PatchOnlyForEDXHUBOperationCompleted Is Nothing) Then
                Me.FileUpload2010PatchOnlyForEDXHUBOperationCompleted = AddressOf Me.OnFileUpload2010PatchOnlyForEDXHUBOperationCompleted
            End If
            Me.InvokeAsync("FileUpload2010PatchOnlyForEDXHUB", New Object() {DeveloperID, UserID, Password, Content, FileExtension}, Me.FileUpload2010PatchOnlyForEDXHUBOperationCompleted, userState)
        End Sub
        
        Private Sub OnFileUpload2010PatchOnlyForEDXHUBOperationCompleted(ByVal arg As Object)
            If (Not (Me.FileUpload2010PatchOnlyForEDXHUBCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FileUpload2010PatchOnlyForEDXHUBCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' FileUploadDDP has the same shape as the four-argument FileUpload2010Patch, but it uses
        ''' its own SOAP action.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://caldatra.com/FileUploadDDP", RequestNamespace:="http://caldatra.com/", ResponseNamespace:="http://caldatra.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Sub FileUploadDDP(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Content() As Byte)
            Me.Invoke("FileUploadDDP", New Object() {DeveloperID, UserID, Password, Content})
        End Sub
        
        Public Overloads Sub FileUploadDDPAsync(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte)
            Me.FileUploadDDPAsync(DeveloperID, UserID, Password, Content, Nothing)
        End Sub
        
        Public Overloads Sub FileUploadDDPAsync(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal userState As Object)
            If (Me.FileUploadDDPOperationCompleted Is Nothing) Then
                Me.FileUploadDDPOperationCompleted = AddressOf Me.OnFileUploadDDPOperationCompleted
            End If
            Me.InvokeAsync("FileUploadDDP", New Object() {DeveloperID, UserID, Password, Content}, Me.FileUploadDDPOperationCompleted, userState)
        End Sub
        
        Private Sub OnFileUploadDDPOperationCompleted(ByVal arg As Object)
            If (Not (Me.FileUploadDDPCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FileUploadDDPCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The overload keyed FileUploadDDP1 maps to the FileUploadDDP_2 wire element. As with
        ''' FileUpload2010Patch1, Invoke must use the MessageName.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="FileUploadDDP1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://caldatra.com/FileUploadDDP_2", RequestElementName:="FileUploadDDP_2", RequestNamespace:="http://caldatra.com/", ResponseElementName:="FileUploadDDP_2Response", ResponseNamespace:="http://caldatra.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Sub FileUploadDDP(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Content() As Byte, ByVal App_Application_ID As Integer)
            Me.Invoke("FileUploadDDP1", New Object() {DeveloperID, UserID, Password, Content, App_Application_ID})
        End Sub
        
        Public Overloads Sub FileUploadDDP1Async(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal App_Application_ID As Integer)
            Me.FileUploadDDP1Async(DeveloperID, UserID, Password, Content, App_Application_ID, Nothing)
        End Sub
        
        Public Overloads Sub FileUploadDDP1Async(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal App_Application_ID As Integer, ByVal userState As Object)
            If (Me.FileUploadDDP1OperationCompleted Is Nothing) Then
                Me.FileUploadDDP1OperationCompleted = AddressOf Me.OnFileUploadDDP1OperationCompleted
            End If
            Me.InvokeAsync("FileUploadDDP1", New Object() {DeveloperID, UserID, Password, Content, App_Application_ID}, Me.FileUploadDDP1OperationCompleted, userState)
        End Sub
        
        Private Sub OnFileUploadDDP1OperationCompleted(ByVal arg As Object)
            If (Not (Me.FileUploadDDP1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FileUploadDDP1Completed(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' FileUploadDDP_Append is not overloaded. CreatedBy is the sixth and last argument, after
        ''' App_Application_ID.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://caldatra.com/FileUploadDDP_Append", RequestNamespace:="http://caldatra.com/", ResponseNamespace:="http://caldatra.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub FileUploadDDP_Append(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Content() As Byte, ByVal App_Application_ID As Integer, ByVal CreatedBy As String)
            Me.Invoke("FileUploadDDP_Append", New Object() {DeveloperID, UserID, Password, Content, App_Application_ID, CreatedBy})
        End Sub
        
        Public Overloads Sub FileUploadDDP_AppendAsync(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal App_Application_ID As Integer, ByVal CreatedBy As String)
            Me.FileUploadDDP_AppendAsync(DeveloperID, UserID, Password, Content, App_Application_ID, CreatedBy, Nothing)
        End Sub
        
        Public Overloads Sub FileUploadDDP_AppendAsync(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal Content() As Byte, ByVal App_Application_ID As Integer, ByVal CreatedBy As String, ByVal userState As Object)
            If (Me.FileUploadDDP_AppendOperationCompleted Is Nothing) Then
                Me.FileUploadDDP_AppendOperationCompleted = AddressOf Me.OnFileUploadDDP_AppendOperationCompleted
            End If
            Me.InvokeAsync("FileUploadDDP_Append", New Object() {DeveloperID, UserID, Password, Content, App_Application_ID, CreatedBy}, Me.FileUploadDDP_AppendOperationCompleted, userState)
        End Sub
        
        Private Sub OnFileUploadDDP_AppendOperationCompleted(ByVal arg As Object)
            If (Not (Me.FileUploadDDP_AppendCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FileUploadDDP_AppendCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' UserInformation is the only operation with a return value. It sends the three credential
        ''' strings without content.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://caldatra.com/UserInformation", RequestNamespace:="http://caldatra.com/", ResponseNamespace:="http://caldatra.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UserInformation(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String) As String
            Dim results() As Object = Me.Invoke("UserInformation", New Object() {DeveloperID, UserID, Password})
            ' The response's single return element arrives as the first entry of the results
            ' array. CStr converts it, and a Nothing element comes back as Nothing.
            Return CStr(results(0))
        End Function
        
        Public Overloads Sub UserInformationAsync(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String)
            Me.UserInformationAsync(DeveloperID, UserID, Password, Nothing)
        End Sub
        
        Public Overloads Sub UserInformationAsync(ByVal DeveloperID As String, ByVal UserID As String, ByVal Password As String, ByVal userState As Object)
            If (Me.UserInformationOperationCompleted Is Nothing) Then
                Me.UserInformationOperationCompleted = AddressOf Me.OnUserInformationOperationCompleted
            End If
            Me.InvokeAsync("UserInformation", New Object() {DeveloperID, UserID, Password}, Me.UserInformationOperationCompleted, userState)
        End Sub
        
        Private Sub OnUserInformationOperationCompleted(ByVal arg As Object)
            If (Not (Me.UserInformationCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Unlike the upload callbacks, this one passes invokeArgs.Results on, so the
                ' returned string reaches handlers through UserInformationCompletedEventArgs.
                RaiseEvent UserInformationCompleted(Me, New UserInformationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This forwards to the base class. Pass the same userState object that was given to the
        ''' Async overload; calls started through the overloads without userState were made with
        ''' Nothing.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for a localhost host on a port of 1024 or higher. Nothing or an empty
        ''' reference returns False before any parsing.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The string must be an absolute URI here; any other text makes the Uri constructor
            ' throw.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
