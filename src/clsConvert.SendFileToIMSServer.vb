' Requests a token from the host by posting the user name and password as a form-encoded body to
' the host's /token address, then reads the server's whole reply as text.
Imports System.IO
Imports System.Net
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text
Partial Module clsConvert
    Public Function SendFileToIMSServer(FilePath As String, DeveloperID As String, UserId As String, _
                          PassWord As String, HostName As String) As String
        Dim UsrID As String, PWd As String, token As String
        UsrID = UserId : PWd = PassWord

        ' Trim removes surrounding spaces from HostName before /token is appended.
        Dim request As WebRequest = WebRequest.Create(HostName.Trim & "/token")
        request.Method = "POST"
        Dim reader As StreamReader
        Dim strData As String = "UserName =" + UsrID + "&Password=" + PWd + "&grant_type=Password"
        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(strData)

        request.ContentType = "application/x-www-form-urlencoded"
        ' ContentLength must equal the byte count of the UTF-8 body and is set before
        ' GetRequestStream opens the stream for writing.
        request.ContentLength = byteArray.Length

        Dim requestStream As Stream = request.GetRequestStream()
        requestStream.Write(byteArray, 0, byteArray.Length)
        requestStream.Close()

        ' GetResponse sends the request and throws a WebException on an error status; nothing here
        ' catches it, so it reaches the caller.
        Dim serverResponse As WebResponse = request.GetResponse()
        Dim dataStream As Stream = serverResponse.GetResponseStream()
        reader = New StreamReader(dataStream)

        Dim response As String = reader.ReadToEnd()
        reader.Close()
        dataStream.Close()
        serverResponse.Close()
    End Function

End Module
