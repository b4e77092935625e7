''' <summary>
''' Sends one file's bytes through the upload web service's FileUploadDDP call and logs diagnostics
''' around it. Before the call, a request entry is logged with the endpoint, IDs and content, and
''' for the password only whether one was supplied. A stopwatch times the call. Either outcome is
''' logged under stage plus .Response, with the proxy's endpoint, status, headers and duration. On
''' failure the exception is described in the log and then rethrown unchanged, so callers still
''' handle it.
''' </summary>
Friend Module AioCdUploadService

    Friend Sub Upload(ByVal filePath As String, _
                      ByVal developerId As String, _
                      ByVal userId As String, _
                      ByVal password As String, _
                      ByVal content() As Byte, _
                      ByVal stage As String)
        Dim objaiocdservice As New com.caldatra.fileuploads.MTDFileUploads()
        Dim timer As Stopwatch = Stopwatch.StartNew()
        AutoUploadDiagnostics.LogServiceRequest(stage & ".Request", objaiocdservice.Url, developerId, userId, filePath, content, Not String.IsNullOrEmpty(password))
        Try
            objaiocdservice.FileUploadDDP(developerId, userId, password, content)
            timer.Stop()
            AutoUploadDiagnostics.LogServiceResponse(stage & ".Response", _
                objaiocdservice.DiagnosticRequestUriValue, _
                objaiocdservice.DiagnosticStatusValue, _
                objaiocdservice.DiagnosticResponseHeadersValue, _
                timer.ElapsedMilliseconds)
        Catch ex As Exception
            timer.Stop()
            AutoUploadDiagnostics.Log(stage & ".Response", "SERVICE_RESPONSE_ERROR; Endpoint=" & _
                objaiocdservice.DiagnosticRequestUriValue & "; HttpStatus=" & _
                objaiocdservice.DiagnosticStatusValue & "; ResponseHeaders=" & _
                objaiocdservice.DiagnosticResponseHeadersValue & "; DurationMs=" & _
                timer.ElapsedMilliseconds.ToString() & "; " & AutoUploadDiagnostics.DescribeServiceException(ex), ex)
            Throw
        End Try
    End Sub

End Module
