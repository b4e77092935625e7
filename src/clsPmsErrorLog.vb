' Writes error and progress text to files under the application's startup folder. The two
' text-file helpers build the same OPERATION\errorlog path from a file name plus .txt, one writing
' a message and one deleting the file if present, and both swallow any exception. LogMessage
' appends a timestamped line to a fixed patch log, optionally emptying it first, and passes the
' same message to AutoUploadDiagnostics.
Imports System.Deployment.Application
Imports System.Data.SqlClient
Imports System.IO
Imports System.Math
Public Class clsPmsErrorLog
    Public Function pmsRuntimeExceptionTracker(ByRef err As ErrObject, ByVal fileName As String, ByVal isAppend As Boolean) As Integer

    End Function

    Public Function pmsStoreInTextFile(ErrorMsg As String, ByVal fileName As String, ByVal isAppend As Boolean) As Integer
        Try
            ' When isAppend is False the file's content is replaced; each message gets a trailing
            ' newline.
            My.Computer.FileSystem.WriteAllText(Application.StartupPath & "\OPERATION\errorlog\" & fileName & ".txt", ErrorMsg & vbNewLine, isAppend)
        Catch ex As Exception
        End Try
    End Function
    Public Function pmsDeleteExceptionTrackerFilejk(ByVal fileName As String) As Integer
        Try
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\OPERATION\errorlog\" & fileName & ".txt") = True Then
                My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\OPERATION\errorlog\" & fileName & ".txt")
            End If
        Catch ex As Exception
        End Try
    End Function

    Public Sub LogMessage(exceptionMessage As String, functionName As String, formName As String, Optional ByVal isClearText As Boolean = False, Optional project As String = "pmspatch")
        Dim folderPath As String = Path.Combine(Application.StartupPath, "OPERATION\PMSPATCH")
        ' Folder creation sits outside the Try, so its failures reach the caller.
        If Not Directory.Exists(folderPath) Then
            Directory.CreateDirectory(folderPath)
        End If
        Dim filePath As String = Path.Combine(folderPath, "PmsPatchLog.txt")
        Try
            ' If requested, clear the file's content
            If isClearText Then
                System.IO.File.WriteAllText(filePath, String.Empty)
            End If

            ' Write to the error log
            Dim logmessageText As String = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff}:{project}: {formName} : {functionName} : {exceptionMessage}" & Environment.NewLine
            ErrorLogRotator.AppendAllText(filePath, logmessageText)
            ' The diagnostics key joins Conversion, the form name and the function name with dots.
            AutoUploadDiagnostics.AppendHumanDetail("Conversion." & formName & "." & functionName, exceptionMessage)
        Catch ex As Exception
        End Try
    End Sub
End Class
