' Writes one line of text to a file, either appending to it or replacing its contents, and returns
' any write failure as message text instead of throwing.
Imports System.IO
Imports Ionic.Zip
Imports DAO
Imports System.Reflection
Imports PmsEssReportNet4v2.PmsReportEss


Partial Module clsConvert


    Public Function mpWriteToTextFile(ByVal Filename As String, ByVal text1 As String, Optional ByVal append As Integer = 0) As String

        Dim rtn As String = ""
        If (System.IO.File.Exists(Filename) = False) Then
        End If
        Dim sw As StreamWriter
        ' Only exactly 1 appends; 0, 2 or any other number overwrites the file.
        If (append = 1) Then
            sw = New StreamWriter(Filename, True)
        Else
            sw = New StreamWriter(Filename)
        End If

        ' Write errors are returned as the message text; errors opening the file above reach the caller.
        Try
            sw.WriteLine(text1)
            sw.Close()

        Catch Ex As Exception
            rtn = Ex.Message
            sw.Close()
        End Try

        ' An empty string means the line was written and the file closed.
        Return rtn
    End Function




End Module
