Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.ExceptionServices
Imports System.Text

''' <summary>
''' Keeps one buffered UTF-8 writer open per output path, so repeated writes reuse a stream instead
''' of reopening the file. WriteAllText either reuses the path's writer or opens one, truncating the
''' file on a non-append call. Everything runs under one shared lock. Written text may stay buffered
''' until CloseAll flushes and disposes every writer, so callers must call CloseAll before the
''' output is complete on disk.
''' </summary>
Module AioCdBufferedFileWriter
    Private ReadOnly writerLock As New Object
    ''' <summary>
    ''' Keys ignore case, so paths differing only in letter case share one open writer.
    ''' </summary>
    Private ReadOnly writers As New Dictionary(Of String, StreamWriter)(StringComparer.OrdinalIgnoreCase)

    Friend Sub WriteAllText(ByVal filePath As String, ByVal value As String, ByVal append As Boolean)
        If String.IsNullOrWhiteSpace(filePath) Then Throw New ArgumentException("AIOCD output path is required.", "filePath")
        ' Null becomes empty, so a non-append call still creates or truncates the file.
        If value Is Nothing Then value = String.Empty

        SyncLock writerLock
            Dim writer As StreamWriter = Nothing
            If Not append Then
                ' Any open writer for this path is closed first, because it still holds the file
                ' and opening a new overwrite writer would fail.
                CloseWriter(filePath)
                Dim directoryPath As String = Path.GetDirectoryName(filePath)
                If Not String.IsNullOrWhiteSpace(directoryPath) Then Directory.CreateDirectory(directoryPath)
                ' The encoding emits a byte-order mark, and the 65536-character buffer delays disk
                ' writes until a flush.
                writer = New StreamWriter(filePath, False, New UTF8Encoding(True), 65536)
                writers(filePath) = writer
            ElseIf Not writers.TryGetValue(filePath, writer) Then
                writer = New StreamWriter(filePath, True, New UTF8Encoding(True), 65536)
                writers(filePath) = writer
            End If

            writer.Write(value)
        End SyncLock
    End Sub

    Friend Sub CloseAll()
        SyncLock writerLock
            Dim firstError As Exception = Nothing
            ' Every writer is disposed even if its flush throws. Only the first error is kept.
            For Each writer In writers.Values
                Try
                    Try
                        writer.Flush()
                    Finally
                        writer.Dispose()
                    End Try
                Catch ex As Exception
                    If firstError Is Nothing Then firstError = ex
                End Try
            Next
            ' The dictionary is cleared before rethrowing, so failed writers are never reused.
            ' ExceptionDispatchInfo keeps the original stack trace.
            writers.Clear()
            If firstError IsNot Nothing Then ExceptionDispatchInfo.Capture(firstError).Throw()
        End SyncLock
    End Sub

    ''' <summary>
    ''' The caller must hold writerLock, since this edits the shared dictionary.
    ''' </summary>
    Private Sub CloseWriter(ByVal filePath As String)
        Dim writer As StreamWriter = Nothing
        If Not writers.TryGetValue(filePath, writer) Then Return

        Try
            writer.Flush()
        Finally
            writer.Dispose()
            writers.Remove(filePath)
        End Try
    End Sub
End Module
