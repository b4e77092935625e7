' Stand-in for Visual Basic's run-time Format (Microsoft.VisualBasic.Strings.Format) where Mono's
' differs from Windows': on Windows, text that holds a number is formatted as that number
' (Format("12", "0000") gives "0012"); Mono's gives the picture alone ("0000"). The program's
' unqualified Format and Format$ calls resolve to this one (it stands in the root namespace);
' everything else is handed to Microsoft.VisualBasic.Strings.Format unchanged.
Public Module VisualBasicStrings

    ''' <summary>The expression formatted by the format expression, text that holds a number as that number.</summary>
    Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
        If TypeOf Expression Is String AndAlso IsNumeric(Expression) Then Expression = CDbl(Expression)
        Return Microsoft.VisualBasic.Strings.Format(Expression, Style)
    End Function

End Module
