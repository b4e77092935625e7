' Lets only one AIOCD run proceed at a time. An interlocked flag stops a second run inside this
' process, and a lock file opened with FileShare.None stops one from another process. TryAcquire
' claims the flag, opens the file, writes owner details and hands the open stream to a RunLease.
' Disposing the lease closes the stream and clears the flag, so the caller must hold the lease for
' the whole run.
Imports System.IO
Imports System.Text
Imports System.Threading

Friend Module AioCdRunCoordinator

    ''' <summary>
    ''' 0 means free and 1 means held; the flag is shared by TryAcquire and RunLease.Dispose.
    ''' </summary>
    Private processRunActive As Integer

    Friend Function TryAcquire(ByRef lease As RunLease, ByRef detail As String) As Boolean
        lease = Nothing
        detail = String.Empty

        ' Sets the flag to 1 only if it was 0, atomically, so two threads cannot both pass.
        If Interlocked.CompareExchange(processRunActive, 1, 0) <> 0 Then
            detail = "Another AIOCD run is already active in this PmsPatch process."
            Return False
        End If

        Try
            Dim operationFolder As String = Path.Combine(Application.StartupPath, "OPERATION", "PMSPATCH")
            Directory.CreateDirectory(operationFolder)
            Dim lockPath As String = Path.Combine(operationFolder, "AIOCDUpload.lock")
            ' While another process holds the file, this open throws IOException, which is handled
            ' below. Release does not delete the file.
            Dim stream As New FileStream(lockPath, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            Dim ownerText As String = "AcquiredUtc=" & DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffZ") & Environment.NewLine & _
                                      "ProcessId=" & Process.GetCurrentProcess().Id.ToString() & Environment.NewLine & _
                                      "Executable=" & Application.ExecutablePath & Environment.NewLine
            Dim ownerBytes() As Byte = Encoding.UTF8.GetBytes(ownerText)
            ' Truncation removes the previous owner's text before the new details are written.
            stream.SetLength(0)
            stream.Write(ownerBytes, 0, ownerBytes.Length)
            stream.Flush(True)
            lease = New RunLease(stream)
            detail = "Exclusive AIOCD run lock acquired; LockFile=" & lockPath & "; ProcessId=" & Process.GetCurrentProcess().Id.ToString()
            Return True
        Catch ex As IOException
            ' Clears the flag so that a later attempt in this process is not blocked.
            Interlocked.Exchange(processRunActive, 0)
            detail = "Another AIOCD preparation/upload is already running, or its exclusive lock cannot be opened; " & ex.Message
            Return False
        Catch ex As Exception
            Interlocked.Exchange(processRunActive, 0)
            detail = "AIOCD run lock could not be created; " & ex.Message
            Return False
        End Try
    End Function

    Friend NotInheritable Class RunLease
        Implements IDisposable

        Private lockStream As FileStream
        Private disposed As Integer

        Friend Sub New(ByVal acquiredStream As FileStream)
            lockStream = acquiredStream
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only the first Dispose call closes the stream and clears the flag; later or
            ' concurrent calls return at once.
            If Interlocked.Exchange(disposed, 1) <> 0 Then Return
            Try
                If lockStream IsNot Nothing Then lockStream.Dispose()
            Finally
                lockStream = Nothing
                Interlocked.Exchange(processRunActive, 0)
            End Try
        End Sub
    End Class

End Module
