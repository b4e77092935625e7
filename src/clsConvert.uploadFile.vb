' Reads the developer ID, user ID and password from the first row of ExportDetail_AI, loads the
' whole given file into memory, and sends its bytes with those credentials through a web-service
' upload call. It returns "OK" on success, or a message when the settings are missing or the
' upload throws. Each upload outcome is written to a timestamped text file and to the log.
Imports System
Imports System.IO

Partial Module clsConvert

    ' === Additional variables ===

    Public Function uploadFile(ByVal zipfilename As String, ByVal con As System.Data.OleDb.OleDbConnection) As String
        Dim dt3 As New DataTable
        Dim da3 As New System.Data.OleDb.OleDbDataAdapter
        da3 = New OleDb.OleDbDataAdapter("select * from ExportDetail_AI", con)
        da3.Fill(dt3)
        da3.Dispose()
        Dim strdev As String = ""
        Dim strnm As String = ""
        Dim stroth As String = ""
        ' Only row 0 is read, so any extra rows are ignored.
        If dt3.Rows.Count > 0 Then

            strdev = dt3.Rows(0).Item("DeveloperID").ToString
            strnm = dt3.Rows(0).Item("UserIDEX").ToString
            stroth = dt3.Rows(0).Item("PasswordEX").ToString
        Else
            dt3.Dispose()
            Return "Developer ID, User ID, Password does't Exist. Please Make Setting First."
        End If
        dt3.Dispose()
        ' A row whose values are blank or only whitespace is treated the same as having no row.
        If strdev.Trim = "" Or strnm.Trim = "" Or stroth.Trim = "" Then
            Return "Developer ID, User ID, Password does't Exist. Please Make Setting First."
        End If
        Dim fi As New FileInfo(zipfilename)
        Dim num7 As Long = fi.Length
        Dim fs As New FileStream(zipfilename, FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(fs)
        ' CInt throws for files larger than Int32.MaxValue bytes, and because this runs before the
        ' Try, that error reaches the caller.
        Dim bytes As Byte() = br.ReadBytes(CInt(num7))
        br.Close()
        fs.Close()
        Dim obj As New clsPmsErrorLog
        Dim inputt As String = ""
        ' The name gets a second-resolution stamp in day-month-year-hour-minute-second order, so
        ' uploads made in the same second share one name.
        inputt = "ImsAioCdUploadError" & Now.ToString("ddMMyyyyHHmmss")
        Dim mts As New com.caldatra.fileuploads.MTDFileUploads
        Try
            mts.FileUploadDDP(strdev, strnm, stroth, bytes)
            obj.pmsStoreInTextFile("Uploaded OK", inputt, True)
            log.LogMessage("Uploaded OK", "uploadFile", "clsConvert.vb", False, "pmspatch")
            Return "OK"
        Catch ex As Exception
            obj.pmsStoreInTextFile("Upload Error:" & ex.Message, inputt, True)
            log.LogMessage("Upload Error:" & ex.Message, "uploadFile", "clsConvert.vb", False, "pmspatch")
            ' The error is returned instead of rethrown, so callers must compare the result with
            ' "OK".
            Return ex.Message
        End Try
    End Function

End Module
