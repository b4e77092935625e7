' Stand-in for PmsGuidSourceNet4.dll, the maker's licence library, which is not in the
' repository. It is a licence stand-in that always refuses: it finds no licence number and no
' registry key, and Encrypt holds no cipher, so it decodes (and encodes) nothing.
Namespace Global.PmsGuidSourceNet4

    ''' <summary>The licence held for a company database: none.</summary>
    Public Class main
        ''' <summary>Looks for the licence of the database open on the connection; finds none.</summary>
        Public Sub main(ByVal connection As Object)
        End Sub

        Public Function getLicenceNo() As String
            Return ""
        End Function
    End Class

    ''' <summary>The registration key kept in the registry: none is there.</summary>
    Public Class JK_KeyRegistration
        Public Function JK_ReadRegKeys(Optional ByVal keyName As String = "", Optional ByVal dataSource As Object = Nothing) As String
            Return ""
        End Function
    End Class

    ''' <summary>Holds no cipher: every text gives back an empty text.</summary>
    Public Class Encrypt
        Public Function encryption(ByVal text As String) As String
            Return ""
        End Function

        Public Function decryption(ByVal text As String) As String
            Return ""
        End Function
    End Class

End Namespace
