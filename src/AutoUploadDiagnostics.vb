' Writes a diagnostic trace of an automatic upload run, but only while a marker file sits next to
' the executable. Each entry is one pipe-delimited line tagged with a per-process run id, thread
' id and trigger source. The Describe functions build semicolon-separated summaries of settings,
' files, upload payloads, service requests, responses and exception chains, which callers pass to
' Log or LogDecision. Secret values appear only as presence flags, lengths or short SHA-256
' prefixes. CleanText is applied to free text so line breaks and pipes cannot break the one-line
' layout. StartSession writes its header at most once per process.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Data
Imports System.Threading
Imports System.Web.Services.Protocols

Module AutoUploadDiagnostics
    ''' <summary>
    ''' Fixed when the module is first used, so every line from one process shares it. The
    ''' millisecond timestamp plus "-P" and the process id keeps two processes started in the same
    ''' millisecond apart.
    ''' </summary>
    Private ReadOnly processRunId As String = DateTime.Now.ToString("yyyyMMdd-HHmmss.fff") & "-P" & Process.GetCurrentProcess().Id.ToString()
    ''' <summary>
    ''' Holds 0 until StartSession runs and 1 afterwards. It is an Integer so Interlocked.Exchange
    ''' can flip it atomically.
    ''' </summary>
    Private diagnosticSessionStarted As Integer = 0

    ReadOnly Property RunId() As String
        Get
            Return processRunId
        End Get
    End Property

    ''' <summary>
    ''' Read from the environment on every access. Only the exact text "1" enables it, so "true" or
    ''' " 1" count as off.
    ''' </summary>
    ReadOnly Property IsDryRun() As Boolean
        Get
            Return String.Equals(Environment.GetEnvironmentVariable("PMSPATCH_DRY_RUN"), "1", StringComparison.Ordinal)
        End Get
    End Property

    ReadOnly Property IsConversionOnly() As Boolean
        Get
            Return String.Equals(Environment.GetEnvironmentVariable("PMSPATCH_CONVERSION_ONLY"), "1", StringComparison.Ordinal)
        End Get
    End Property

    ''' <summary>
    ''' Log creates the OPERATION\PMSPATCH folder under the startup path on demand, so it need not
    ''' exist beforehand.
    ''' </summary>
    Function GetTraceFilePath() As String
        Return Path.Combine(Application.StartupPath, "OPERATION", "PMSPATCH", "AutoUploadTrace.txt")
    End Function

    Function GetDebugTriggerFilePath() As String
        Return Path.Combine(Application.StartupPath, "ErrorLogA.txt")
    End Function

    ''' <summary>
    ''' Any exception from the existence check is reported as disabled, so diagnostics never throw
    ''' to callers.
    ''' </summary>
    Function IsDebugTriggerEnabled() As Boolean
        Try
            Return System.IO.File.Exists(GetDebugTriggerFilePath())
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True only when the marker is present and the dialog is not the special company one.
    ''' </summary>
    Function ShouldShowDebugControls(ByVal markerPresent As Boolean, ByVal isSpecialCompanyDialog As Boolean) As Boolean
        Return markerPresent AndAlso Not isSpecialCompanyDialog
    End Function

    ''' <summary>
    ''' The human trace target is the trigger file itself, so human detail lines land in the same
    ''' file whose presence switches logging on.
    ''' </summary>
    Function GetHumanTraceFilePath() As String
        Return GetDebugTriggerFilePath()
    End Function

    Function IsHumanTraceEnabled() As Boolean
        Return IsDebugTriggerEnabled()
    End Function

    ''' <summary>
    ''' Precedence runs as follows: a non-blank PMSPATCH_TRIGGER_SOURCE wins; otherwise any argument
    ''' containing "|PMS|" (case-insensitive) or clsConvert.CallingSource yields PMS_STARTUP;
    ''' otherwise INTERACTIVE. Log calls this for every line, so the source is re-evaluated each
    ''' time.
    ''' </summary>
    Function GetTriggerSource() As String
        Dim configuredSource As String = Environment.GetEnvironmentVariable("PMSPATCH_TRIGGER_SOURCE")
        If String.IsNullOrWhiteSpace(configuredSource) Then
            For Each argument As String In My.Application.CommandLineArgs
                If argument.IndexOf("|PMS|", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Return "PMS_STARTUP"
                End If
            Next

            If clsConvert.CallingSource Then
                Return "PMS_STARTUP"
            End If

            Return "INTERACTIVE"
        End If

        Return CleanText(configuredSource)
    End Function

    Sub StartSession(ByVal stage As String)
        ' Exchange returns the old value, so only the first caller sees 0, even under concurrent
        ' calls. The flag is set even when the marker is absent and Log writes nothing, so no
        ' later call writes a header.
        If Interlocked.Exchange(diagnosticSessionStarted, 1) <> 0 Then Exit Sub

        ' Arguments are redacted one by one before being joined, so raw argument text is never
        ' written.
        Dim arguments As New List(Of String)
        For Each argument As String In My.Application.CommandLineArgs
            arguments.Add(RedactCommandArgument(argument))
        Next

        Log(stage,
            "SessionStart" &
            "; Version=" & My.Application.Info.Version.ToString() &
            "; Trigger=" & GetTriggerSource() &
            "; DryRun=" & IsDryRun.ToString() &
            "; ConversionOnly=" & IsConversionOnly.ToString() &
            "; DebugTrigger=" & If(IsDebugTriggerEnabled(), "Enabled", "Disabled") &
            "; ParentPID=" & CleanText(Environment.GetEnvironmentVariable("PMSPATCH_PARENT_PID")) &
            "; Arguments=" & String.Join(",", arguments.ToArray()) &
            "; StartupPath=" & Application.StartupPath)
    End Sub

    ''' <summary>
    ''' The whole body is guarded by an empty Catch, so a failure to trace never reaches the caller.
    ''' The marker is checked on every call, so creating or deleting the file switches tracing
    ''' without a restart.
    ''' </summary>
    Sub Log(ByVal stage As String, ByVal message As String, Optional ByVal ex As Exception = Nothing)
        Try
            If Not IsDebugTriggerEnabled() Then Exit Sub

            Dim directoryPath As String = Path.GetDirectoryName(GetTraceFilePath())
            If Not Directory.Exists(directoryPath) Then
                Directory.CreateDirectory(directoryPath)
            End If

            ' With an exception, its type, message and stack are appended. The same detail is also
            ' passed to GlobalErrorHandler.LogMessage, which happens only when ex is supplied.
            Dim detail As String = CleanText(message)
            If ex IsNot Nothing Then
                detail &= "; ExceptionType=" & ex.GetType().FullName &
                    "; Exception=" & CleanText(ex.Message) &
                    "; Stack=" & CleanText(ex.StackTrace)
            End If

            ' Fields are separated by " | ", which is why every free-text field first goes through
            ' CleanText to turn embedded pipes into slashes.
            Dim line As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") &
                " | RunId=" & processRunId &
                " | PID=" & Process.GetCurrentProcess().Id.ToString() &
                " | TID=" & Thread.CurrentThread.ManagedThreadId.ToString() &
                " | Trigger=" & GetTriggerSource() &
                " | Stage=" & CleanText(stage) &
                " | " & detail & Environment.NewLine

            ErrorLogRotator.AppendAllText(GetTraceFilePath(), line)
            If ex IsNot Nothing Then
                GlobalErrorHandler.LogMessage(detail, stage, "PmsPatch.AutoUpload")
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Unlike Log, this does not create any folder, and it writes through AppendExistingText to the
    ''' marker file path.
    ''' </summary>
    Sub AppendHumanDetail(ByVal stage As String, ByVal message As String)
        Try
            If Not IsDebugTriggerEnabled() Then Exit Sub

            Dim line As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") &
                " | RunId=" & processRunId &
                " | DetailStage=" & CleanText(stage) &
                " | " & CleanText(message) & Environment.NewLine

            ErrorLogRotator.AppendExistingText(GetHumanTraceFilePath(), line)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The detail is appended only when it is not blank. For example, LogDecision("Upload", "Skip",
    ''' "NotDue") logs "Decision=Skip; Outcome=NotDue".
    ''' </summary>
    Sub LogDecision(ByVal stage As String, ByVal decision As String, ByVal outcome As String, Optional ByVal detail As String = "")
        Log(stage, "Decision=" & CleanText(decision) & "; Outcome=" & CleanText(outcome) &
            If(String.IsNullOrWhiteSpace(detail), "", "; " & CleanText(detail)))
    End Sub

    ''' <summary>
    ''' Only the first row is described. Column values come back as text or as the sentinels
    ''' "&lt;missing-column&gt;" and "&lt;null&gt;".
    ''' </summary>
    Function DescribeSettings(ByVal settings As DataTable) As String
        If settings Is Nothing Then Return "SettingsTable=Nothing"
        If settings.Rows.Count = 0 Then Return "SettingsRows=0"

        Dim row As DataRow = settings.Rows(0)
        Return "SettingsRows=" & settings.Rows.Count.ToString() &
            "; DeveloperIdPresent=" & HasText(row, "DeveloperID").ToString() &
            "; UserIdPresent=" & HasText(row, "UserIDEX").ToString() &
            "; PasswordPresent=" & HasText(row, "PasswordEX").ToString() &
            "; " & DescribeSensitiveValue("StockistCode", GetValue(row, "stockistscode")) &
            "; Frequency=" & GetValue(row, "AutoUploadFrequency") &
            "; LastUpload=" & GetDateValue(row, "LastUploadDateTime") &
            "; Vendor=" & GetValue(row, "Vendor") &
            "; ExportType=" & GetValue(row, "ExportType") &
            "; CompanyCodesPresent=" & HasText(row, "CompanyCodes").ToString()
    End Function

    ''' <summary>
    ''' Reports one of three states: empty path, missing file, or size and last write time.
    ''' Inspection errors are returned inline as InspectError rather than thrown.
    ''' </summary>
    Function DescribeFile(ByVal pathValue As String) As String
        Try
            If String.IsNullOrWhiteSpace(pathValue) Then Return "Path=<empty>"
            If Not System.IO.File.Exists(pathValue) Then Return "Path=" & pathValue & "; Exists=False"

            Dim info As New FileInfo(pathValue)
            Return "Path=" & pathValue &
                "; Exists=True" &
                "; Length=" & info.Length.ToString() &
                "; LastWrite=" & info.LastWriteTime.ToString("yyyy-MM-dd HH:mm:ss")
        Catch ex As Exception
            Return "Path=" & pathValue & "; InspectError=" & CleanText(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A null array gives Bytes=0 and "&lt;not available&gt;", while an empty array gives Bytes=0
    ''' plus the hash of zero bytes, so the two cases stay distinguishable. The full hash is 64 hex
    ''' characters with BitConverter's dashes removed.
    ''' </summary>
    Function DescribeUploadContent(ByVal pathValue As String, ByVal content() As Byte) As String
        Dim fileName As String = If(String.IsNullOrWhiteSpace(pathValue), "<empty>", Path.GetFileName(pathValue))
        Dim byteCount As Integer = If(content Is Nothing, 0, content.Length)
        Dim hash As String = "<not available>"
        If content IsNot Nothing Then
            Using hasher As SHA256 = SHA256.Create()
                hash = BitConverter.ToString(hasher.ComputeHash(content)).Replace("-", "")
            End Using
        End If

        Return "FileName=" & CleanText(fileName) &
            "; Bytes=" & byteCount.ToString() &
            "; SHA256=" & hash
    End Function

    Sub LogServiceRequest(ByVal stage As String, ByVal endpoint As String, ByVal developerId As String, ByVal userId As String, ByVal filePath As String, ByVal content() As Byte, Optional ByVal passwordPresent As Boolean = True)
        Log(stage, DescribeServiceRequest(endpoint, developerId, userId, filePath, content, passwordPresent))
    End Sub

    ''' <summary>
    ''' Renders the request as text for the log. The password is never passed in, only the caller's
    ''' passwordPresent flag, which defaults to True. The binary content is replaced by its file
    ''' name, size and hash.
    ''' </summary>
    Function DescribeServiceRequest(ByVal endpoint As String, ByVal developerId As String, ByVal userId As String, ByVal filePath As String, ByVal content() As Byte, Optional ByVal passwordPresent As Boolean = True) As String
        Return "SERVICE_REQUEST_BEGIN" &
            "; Service=AIOCD" &
            "; Operation=FileUploadDDP" &
            "; Endpoint=" & CleanText(endpoint) &
            "; Method=POST" &
            "; ContentType=text/xml; SOAPAction=http://caldatra.com/FileUploadDDP" &
            "; SOAPBody=<FileUploadDDP>" &
            "<DeveloperID>[" & DescribeSensitiveValue("DeveloperID", developerId) & "]</DeveloperID>" &
            "<UserID>[" & DescribeSensitiveValue("UserID", userId) & "]</UserID>" &
            "<Password>[REDACTED; Present=" & passwordPresent.ToString() & "]</Password>" &
            "<Content>[BINARY OMITTED; " & DescribeUploadContent(filePath, content) & "]</Content>" &
            "</FileUploadDDP>" &
            "; SERVICE_REQUEST_END"
    End Function

    ''' <summary>
    ''' The value is trimmed before hashing, so " u1 " and "u1" match. For example, label "UserID"
    ''' with "  u1 " gives "UserIDPresent=True; UserIDLength=2; UserIDSHA256Prefix=" followed by 12
    ''' hex characters. GetValue's sentinels count as absent.
    ''' </summary>
    Function DescribeSensitiveValue(ByVal label As String, ByVal value As String) As String
        Dim trimmedValue As String = If(value Is Nothing, String.Empty, value.Trim())
        If trimmedValue.Length = 0 OrElse String.Equals(trimmedValue, "<null>", StringComparison.Ordinal) OrElse
           String.Equals(trimmedValue, "<missing-column>", StringComparison.Ordinal) Then
            Return CleanText(label) & "Present=False"
        End If

        Dim hash As String
        Using hasher As SHA256 = SHA256.Create()
            hash = BitConverter.ToString(hasher.ComputeHash(Text.Encoding.UTF8.GetBytes(trimmedValue))).Replace("-", "").Substring(0, 12)
        End Using

        Return CleanText(label) & "Present=True; " &
            CleanText(label) & "Length=" & trimmedValue.Length.ToString() & "; " &
            CleanText(label) & "SHA256Prefix=" & hash
    End Function

    Sub LogServiceResponse(ByVal stage As String, ByVal endpoint As String, ByVal status As String, ByVal responseHeaders As String, ByVal elapsedMilliseconds As Long)
        Log(stage, DescribeServiceResponse(endpoint, status, responseHeaders, elapsedMilliseconds))
    End Sub

    ''' <summary>
    ''' The contract and return text are fixed. Only the endpoint, status, headers and duration vary
    ''' per call.
    ''' </summary>
    Function DescribeServiceResponse(ByVal endpoint As String, ByVal status As String, ByVal responseHeaders As String, ByVal elapsedMilliseconds As Long) As String
        Return "SERVICE_RESPONSE_BEGIN" &
            "; Service=AIOCD" &
            "; Operation=FileUploadDDP" &
            "; Endpoint=" & CleanText(endpoint) &
            "; HttpStatus=" & CleanText(status) &
            "; ResponseHeaders=" & CleanText(responseHeaders) &
            "; SOAPBodyContract=<FileUploadDDPResponse />" &
            "; ReturnContract=Void (the service defines no response value)" &
            "; DurationMs=" & elapsedMilliseconds.ToString() &
            "; SERVICE_RESPONSE_END"
    End Function

    ''' <summary>
    ''' Walks the InnerException chain for at most six levels (depth 0 to 5), so very deep chains
    ''' stay bounded. SoapException levels add Soap.Code, Actor and Detail entries right after that
    ''' level's message. These entries carry no depth index.
    ''' </summary>
    Function DescribeServiceException(ByVal ex As Exception) As String
        If ex Is Nothing Then Return "Exception=<none>"

        Dim parts As New List(Of String)
        Dim current As Exception = ex
        Dim depth As Integer = 0
        Do While current IsNot Nothing AndAlso depth < 6
            parts.Add("Exception[" & depth.ToString() & "].Type=" & current.GetType().FullName)
            parts.Add("Exception[" & depth.ToString() & "].Message=" & CleanText(current.Message))
            Dim soap As SoapException = TryCast(current, SoapException)
            If soap IsNot Nothing Then
                parts.Add("Soap.Code=" & If(soap.Code Is Nothing, "", CleanText(soap.Code.ToString())))
                parts.Add("Soap.Actor=" & CleanText(soap.Actor))
                parts.Add("Soap.Detail=" & If(soap.Detail Is Nothing, "<none>", CleanText(soap.Detail.OuterXml)))
            End If
            current = current.InnerException
            depth += 1
        Loop

        Return String.Join("; ", parts.ToArray())
    End Function

    Private Function HasText(ByVal row As DataRow, ByVal columnName As String) As Boolean
        Return GetValue(row, columnName).Length > 0
    End Function

    ''' <summary>
    ''' The two sentinels let the log tell a missing column apart from a database null.
    ''' </summary>
    Private Function GetValue(ByVal row As DataRow, ByVal columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then
            Return "<missing-column>"
        End If

        If row.IsNull(columnName) Then Return "<null>"
        Return CleanText(Convert.ToString(row(columnName)))
    End Function

    ''' <summary>
    ''' Convertible values print as yyyy-MM-dd. Values that cannot be converted fall back to their
    ''' cleaned raw text.
    ''' </summary>
    Private Function GetDateValue(ByVal row As DataRow, ByVal columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then
            Return "<missing-column>"
        End If

        If row.IsNull(columnName) Then Return "<null>"

        Try
            Return Convert.ToDateTime(row(columnName)).ToString("yyyy-MM-dd")
        Catch
            Return CleanText(Convert.ToString(row(columnName)))
        End Try
    End Function

    ''' <summary>
    ''' When "|PMS|" occurs, the text before it is kept and everything after is replaced. For
    ''' example, "C:\x|PMS|secret" becomes "C:\x|PMS|&lt;redacted-password&gt;", which Log's
    ''' CleanText then shows as "C:\x/PMS/&lt;redacted-password&gt;". Any other argument is reduced
    ''' to its length.
    ''' </summary>
    Private Function RedactCommandArgument(ByVal argument As String) As String
        If String.IsNullOrEmpty(argument) Then Return "<empty>"

        Dim passwordTokenIndex As Integer = argument.IndexOf("|PMS|", StringComparison.OrdinalIgnoreCase)
        If passwordTokenIndex >= 0 Then
            Return argument.Substring(0, passwordTokenIndex) & "|PMS|<redacted-password>"
        End If

        Return "<redacted-argument; length=" & argument.Length.ToString() & ">"
    End Function

    ''' <summary>
    ''' Each CR and LF becomes its own space, so a CRLF turns into two spaces. Null becomes an empty
    ''' string.
    ''' </summary>
    Private Function CleanText(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace(Chr(13), " ").Replace(Chr(10), " ").Replace("|", "/")
    End Function
End Module
