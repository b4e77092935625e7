' Stand-in for the web servers this program talks to and that cannot be had here: the AIOCD
' upload service (MTDFileUploads, http://caldatra.com/), the licence/authorisation service
' (asWSCheckServices, http://tempuri.org/) and the vendor JSON endpoints (/json/<name>).
' It is a stand-in, not the real servers: an HttpListener on http://127.0.0.1:<port>/ that
' answers SOAP 1.1 the way the generated proxies send it.
'   FileUploadDDP      saves the uploaded bytes in the store folder as
'                      FileUploadDDP_<DeveloperID>_<UserID>_<time>.dat for the accounts it was
'                      started with; any other credentials get a SOAP fault.
'   asWSCheckServices  always answers FAILED (no licence is granted here).
'   POST /json/<name>  the body is saved as json_<name>_<time>.json and a short text answered.
' Anything else gets a SOAP fault.
' Run: mono PmsStubService.exe <storeFolder> [port [developer:user:password ...]]
'      (port 8765 by default; each account accepted by FileUploadDDP is one argument)
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml.Linq

Module PmsStubService

    Private store As String
    Private ReadOnly accounts As New HashSet(Of String)
    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly Caldatra As XNamespace = "http://caldatra.com/"
    Private ReadOnly Tempuri As XNamespace = "http://tempuri.org/"

    Sub Main(ByVal args() As String)
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: PmsStubService.exe <storeFolder> [port [developer:user:password ...]]")
            Environment.Exit(2)
        End If
        store = Path.GetFullPath(args(0))
        Directory.CreateDirectory(store)
        Dim port = If(args.Length > 1, CInt(args(1)), 8765)
        accounts.UnionWith(args.Skip(2))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("PmsStubService on http://127.0.0.1:" & port & "/ storing in " & store)
        Do
            Dim context = listener.GetContext()
            Try
                Answer(context)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
            End Try
        Loop
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim request = context.Request
        Dim body As Byte()
        Using ms As New MemoryStream()
            request.InputStream.CopyTo(ms)
            body = ms.ToArray()
        End Using
        Dim urlPath = request.Url.AbsolutePath
        Console.WriteLine(request.HttpMethod & " " & urlPath & " " & request.Headers("SOAPAction"))

        If request.HttpMethod = "POST" AndAlso urlPath.StartsWith("/json/", StringComparison.OrdinalIgnoreCase) AndAlso urlPath.Length > 6 Then
            Dim name = Safe(urlPath.Substring(6))
            Dim file = NewFile("json_" & name, ".json")
            System.IO.File.WriteAllBytes(file, body)
            Reply(context, 200, "text/plain; charset=utf-8", "Received " & body.Length & " bytes for " & name)
            Exit Sub
        End If

        Dim call_ As XElement = Nothing
        If request.HttpMethod = "POST" Then
            Try
                call_ = XDocument.Parse(Encoding.UTF8.GetString(body)).Root.Element(Soap + "Body").Elements().First()
            Catch ex As Exception
                call_ = Nothing
            End Try
        End If
        Dim action = If(request.Headers("SOAPAction"), "").Trim(""""c)
        If call_ Is Nothing OrElse action <> call_.Name.NamespaceName & call_.Name.LocalName Then
            Fault(context, "soap:Client", "Not a SOAP 1.1 call this service knows.")
        ElseIf call_.Name = Caldatra + "FileUploadDDP" AndAlso urlPath.Equals("/FileUploads.asmx", StringComparison.OrdinalIgnoreCase) Then
            Dim dev = Value(call_, Caldatra + "DeveloperID")
            Dim user = Value(call_, Caldatra + "UserID")
            If Not accounts.Contains(dev & ":" & user & ":" & Value(call_, Caldatra + "Password")) Then
                Fault(context, "soap:Server", "Invalid Developer ID, User ID or Password.")
                Exit Sub
            End If
            Dim file = NewFile("FileUploadDDP_" & Safe(dev) & "_" & Safe(user), ".dat")
            System.IO.File.WriteAllBytes(file, Convert.FromBase64String(Value(call_, Caldatra + "Content")))
            Envelope(context, New XElement(Caldatra + "FileUploadDDPResponse"))
        ElseIf call_.Name = Tempuri + "asWSCheckServices" AndAlso urlPath.Equals("/pmsDcrService.asmx", StringComparison.OrdinalIgnoreCase) Then
            Envelope(context, New XElement(Tempuri + "asWSCheckServicesResponse", New XElement(Tempuri + "asWSCheckServicesResult", "FAILED")))
        Else
            Fault(context, "soap:Client", "Server did not recognize the value of HTTP Header SOAPAction: " & action & ".")
        End If
    End Sub

    Private Function Value(ByVal call_ As XElement, ByVal name As XName) As String
        Dim e = call_.Element(name)
        Return If(e Is Nothing, "", e.Value)
    End Function

    ''' <summary>A name that is safe as part of a file name.</summary>
    Private Function Safe(ByVal text As String) As String
        For Each c In Path.GetInvalidFileNameChars()
            text = text.Replace(c, "_"c)
        Next
        Return text
    End Function

    ''' <summary>A file in the store folder that does not exist yet.</summary>
    Private Function NewFile(ByVal prefix As String, ByVal extension As String) As String
        Dim stamp = Date.Now.ToString("yyyyMMddHHmmssfff")
        Dim file = Path.Combine(store, prefix & "_" & stamp & extension)
        Dim n = 1
        While System.IO.File.Exists(file)
            n += 1
            file = Path.Combine(store, prefix & "_" & stamp & "_" & n & extension)
        End While
        Console.WriteLine("stored " & file)
        Return file
    End Function

    Private Sub Envelope(ByVal context As HttpListenerContext, ByVal content As XElement, Optional ByVal status As Integer = 200)
        Dim doc As New XDocument(New XDeclaration("1.0", "utf-8", Nothing),
            New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap.NamespaceName),
                New XElement(Soap + "Body", content)))
        Reply(context, status, "text/xml; charset=utf-8", doc.Declaration.ToString() & doc.ToString(SaveOptions.DisableFormatting))
    End Sub

    Private Sub Fault(ByVal context As HttpListenerContext, ByVal code As String, ByVal text As String)
        Envelope(context, New XElement(Soap + "Fault", New XElement("faultcode", code), New XElement("faultstring", text), New XElement("detail")), 500)
    End Sub

    Private Sub Reply(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal contentType As String, ByVal text As String)
        Dim bytes = New UTF8Encoding(False).GetBytes(text)
        context.Response.StatusCode = status
        context.Response.ContentType = contentType
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

End Module
