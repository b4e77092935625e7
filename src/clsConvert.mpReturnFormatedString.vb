Partial Module clsConvert

    Private Function mpReturnFormatedString(ByVal strToFormat As String, ByVal totlength As Integer) As String
        Dim stRet As String = ""
        Dim StrLength As String = strToFormat.Length
        ' Negative when the text is longer than totlength.
        Dim intDiff As Integer = totlength - StrLength
        stRet = strToFormat.PadRight(totlength)
        Return stRet
    End Function

End Module
