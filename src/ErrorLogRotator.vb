' Appends text to a log file while capping its size: before an append, a file that would grow past
' the limit is renamed to a timestamped archive, and archives beyond a count are deleted, oldest
' first. Calls within one process are serialized by a shared lock, and writers in other processes
' using the same path by a named mutex built from the full path. If the mutex cannot be created,
' work proceeds without it; if it exists but is not obtained within a second, rotation is skipped.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Friend NotInheritable Class ErrorLogRotator
    ''' <summary>
    ''' 20 MiB, or 20,971,520 bytes, is the size the file may reach after an append.
    ''' </summary>
    Friend Const DefaultMaximumBytes As Long = 20L * 1024L * 1024L
    Friend Const DefaultMaximumArchives As Integer = 5
    ''' <summary>
    ''' Upper bound on waiting for another process to finish with the same log.
    ''' </summary>
    Private Const CoordinationWaitMilliseconds As Integer = 1000

    Private Shared ReadOnly RotationSync As New Object()
    Private Shared ReadOnly Utf8WithoutBom As New UTF8Encoding(False)

    Private Sub New()
    End Sub

    Friend Shared Sub AppendAllText(ByVal logPath As String, ByVal text As String)
        AppendAllText(logPath, text, DefaultMaximumBytes, DefaultMaximumArchives)
    End Sub

    ''' <summary>
    ''' Never rotates and never creates the file; if another process holds the mutex past the wait,
    ''' the text is dropped.
    ''' </summary>
    Friend Shared Sub AppendExistingText(ByVal logPath As String, ByVal text As String)
        If String.IsNullOrWhiteSpace(logPath) Then
            Throw New ArgumentException("A log path is required.", "logPath")
        End If
        If text Is Nothing Then
            text = String.Empty
        End If
        If Not System.IO.File.Exists(logPath) Then
            Return
        End If

        SyncLock RotationSync
            Dim coordinationMutex As Mutex = Nothing
            Dim coordinationAvailable As Boolean = False
            Dim coordinationAcquired As Boolean = TryAcquireCoordinationMutex( _
                logPath, coordinationMutex, coordinationAvailable)
            Try
                If coordinationAvailable AndAlso Not coordinationAcquired Then
                    Return
                End If
                ' Checked again under coordination, since another writer may have moved the file
                ' to an archive while this call waited.
                If Not System.IO.File.Exists(logPath) Then
                    Return
                End If

                ' FileMode.Open throws on a missing file instead of creating one;
                ' FileShare.ReadWrite lets others keep the file open.
                Using stream As New FileStream(logPath, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
                    stream.Seek(0, SeekOrigin.End)
                    Using writer As New StreamWriter(stream, Utf8WithoutBom)
                        writer.Write(text)
                    End Using
                End Using
            Finally
                If coordinationAcquired AndAlso coordinationMutex IsNot Nothing Then
                    Try
                        coordinationMutex.ReleaseMutex()
                    Catch
                    End Try
                End If
                If coordinationMutex IsNot Nothing Then
                    coordinationMutex.Dispose()
                End If
            End Try
        End SyncLock
    End Sub

    Friend Shared Sub AppendAllText( _
        ByVal logPath As String, _
        ByVal text As String, _
        ByVal maximumBytes As Long, _
        ByVal maximumArchives As Integer)
        If String.IsNullOrWhiteSpace(logPath) Then
            Throw New ArgumentException("A log path is required.", "logPath")
        End If
        If maximumBytes <= 0 Then
            Throw New ArgumentOutOfRangeException("maximumBytes")
        End If
        If maximumArchives < 0 Then
            Throw New ArgumentOutOfRangeException("maximumArchives")
        End If
        If text Is Nothing Then
            text = String.Empty
        End If

        SyncLock RotationSync
            Dim coordinationMutex As Mutex = Nothing
            Dim coordinationAvailable As Boolean = False
            Dim coordinationAcquired As Boolean = TryAcquireCoordinationMutex( _
                logPath, coordinationMutex, coordinationAvailable)
            Try
                ' Rotation runs only with the mutex held or when no mutex could be made, and its
                ' failures are swallowed so the append still happens.
                If coordinationAcquired OrElse Not coordinationAvailable Then
                    Try
                        TryRotate(logPath, text, maximumBytes, maximumArchives)
                    Catch
                    End Try
                End If
                ' Recreates the file if rotation just moved it away, so each rotation starts a
                ' fresh log.
                System.IO.File.AppendAllText(logPath, text)
            Finally
                If coordinationAcquired AndAlso coordinationMutex IsNot Nothing Then
                    Try
                        coordinationMutex.ReleaseMutex()
                    Catch
                    End Try
                End If
                If coordinationMutex IsNot Nothing Then
                    coordinationMutex.Dispose()
                End If
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns whether this thread now owns the mutex; coordinationAvailable separately reports
    ''' whether a mutex object exists.
    ''' </summary>
    Private Shared Function TryAcquireCoordinationMutex( _
        ByVal logPath As String, _
        ByRef coordinationMutex As Mutex, _
        ByRef coordinationAvailable As Boolean) As Boolean
        Try
            coordinationMutex = New Mutex(False, BuildMutexName(logPath))
            coordinationAvailable = True
            Try
                Return coordinationMutex.WaitOne(CoordinationWaitMilliseconds)
            Catch e As AbandonedMutexException
                ' An abandoned mutex still passes ownership to this thread, so it counts as
                ' acquired.
                Return True
            End Try
        Catch
            If coordinationMutex IsNot Nothing Then
                coordinationMutex.Dispose()
            End If
            coordinationMutex = Nothing
            coordinationAvailable = False
            Return False
        End Try
    End Function

    Private Shared Function BuildMutexName(ByVal logPath As String) As String
        ' The full, upper-cased path makes relative or differently cased spellings of one file
        ' share a mutex; the hash gives a fixed 64-character hex name.
        Dim canonicalPath As String = Path.GetFullPath(logPath).ToUpperInvariant()
        Using sha As SHA256 = SHA256.Create()
            Dim hash As Byte() = sha.ComputeHash(Utf8WithoutBom.GetBytes(canonicalPath))
            Return "Local\PMSWNET_ErrorLog_" & BitConverter.ToString(hash).Replace("-", String.Empty)
        End Using
    End Function

    Private Shared Sub TryRotate( _
        ByVal logPath As String, _
        ByVal text As String, _
        ByVal maximumBytes As Long, _
        ByVal maximumArchives As Integer)
        If Not System.IO.File.Exists(logPath) Then
            Return
        End If

        Dim currentBytes As Long = New FileInfo(logPath).Length
        ' An empty file is never rotated, so one oversized text still lands in a fresh file.
        If currentBytes <= 0 Then
            Return
        End If

        Dim appendBytes As Long = Utf8WithoutBom.GetByteCount(text)
        ' The first test prevents overflow in the sum; for example 20,000,000 bytes plus a
        ' 1,000,000 byte append gives 21,000,000, over the default limit, so the file rotates.
        If appendBytes <= Long.MaxValue - currentBytes AndAlso _
           currentBytes + appendBytes <= maximumBytes Then
            Return
        End If

        Dim archivePath As String = BuildArchivePath(logPath)
        Try
            ' If the move fails, rotation is abandoned and the append goes to the oversized file.
            System.IO.File.Move(logPath, archivePath)
        Catch
            Return
        End Try

        Try
            PruneArchives(logPath, maximumArchives)
        Catch
        End Try
    End Sub

    Private Shared Function BuildArchivePath(ByVal logPath As String) As String
        Dim directoryPath As String = Path.GetDirectoryName(logPath)
        If String.IsNullOrEmpty(directoryPath) Then
            directoryPath = Directory.GetCurrentDirectory()
        End If
        Dim stem As String = Path.GetFileNameWithoutExtension(logPath)
        Dim extension As String = Path.GetExtension(logPath)
        ' Names have one-second resolution, so app.log becomes app_{stamp}.log, and a second
        ' rotation in the same second gets app_{stamp}_1.log, then _2.
        Dim timestamp As String = DateTime.Now.ToString("yyyyMMdd_HHmmss")
        Dim archivePath As String = Path.Combine(directoryPath, stem & "_" & timestamp & extension)
        Dim suffix As Integer = 1
        Do While System.IO.File.Exists(archivePath)
            archivePath = Path.Combine( _
                directoryPath, stem & "_" & timestamp & "_" & suffix.ToString() & extension)
            suffix += 1
        Loop
        Return archivePath
    End Function

    Private Shared Sub PruneArchives(ByVal activePath As String, ByVal maximumArchives As Integer)
        Dim directoryPath As String = Path.GetDirectoryName(activePath)
        If String.IsNullOrEmpty(directoryPath) Then
            directoryPath = Directory.GetCurrentDirectory()
        End If
        Dim stem As String = Path.GetFileNameWithoutExtension(activePath)
        Dim extension As String = Path.GetExtension(activePath)
        ' Only names of the form BuildArchivePath produces match, so other files sharing the stem
        ' and wildcard are kept.
        Dim archivePattern As String = "^" & Regex.Escape(stem) & _
            "_\d{8}_\d{6}(?:_\d+)?" & Regex.Escape(extension) & "$"

        Dim archives As New List(Of FileInfo)()
        Dim filePaths As String() = Directory.GetFiles(directoryPath, stem & "_*" & extension)
        For Each filePath As String In filePaths
            If Regex.IsMatch(Path.GetFileName(filePath), archivePattern, RegexOptions.IgnoreCase) Then
                archives.Add(New FileInfo(filePath))
            End If
        Next

        ' Sorts newest first by last write time, so the indexes from maximumArchives on are the
        ' oldest; with seven archives and a maximum of five, indexes 5 and 6 are deleted, and a
        ' maximum of zero deletes every archive, including the one just made.
        archives.Sort(Function(left As FileInfo, right As FileInfo) _
            right.LastWriteTimeUtc.CompareTo(left.LastWriteTimeUtc))
        For index As Integer = maximumArchives To archives.Count - 1
            Try
                ' A file that cannot be deleted is skipped and the rest are still pruned.
                archives(index).Delete()
            Catch
            End Try
        Next
    End Sub
End Class
