' Stand-in for Microsoft.VisualBasic.Compatibility.dll (namespace
' Microsoft.VisualBasic.Compatibility.VB6), the Visual Basic 6 upgrade support library, which is
' not on this machine. Only the members the program calls: ShowForm, Format and FixedLengthString.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ''' <summary>Shows a form as VB6's Form.Show did: Modal 1 shows it modally (over OwnerForm if given).</summary>
        Public Sub ShowForm(ByVal Form As System.Windows.Forms.Form, Optional ByVal Modal As Integer = 0, Optional ByVal OwnerForm As System.Windows.Forms.Form = Nothing)
            If Modal = 1 Then
                Form.ShowDialog(OwnerForm)
            Else
                Form.Show(OwnerForm)
            End If
        End Sub

        ''' <summary>VB6's Format: the expression formatted by the format expression (the program's Format stand-in).</summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Global.PmsPatch.VisualBasicStrings.Format(Expression, Style)
        End Function

    End Module

    ''' <summary>VB6's String * n: a text that always holds exactly n characters, padded with spaces.</summary>
    Public Class FixedLengthString
        Private ReadOnly length As Integer
        Private text As String

        Public Sub New(ByVal MaxChars As Integer)
            length = MaxChars
            text = New String(" "c, MaxChars)
        End Sub

        Public Property Value As String
            Get
                Return text
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                If value.Length > length Then value = value.Substring(0, length)
                text = value.PadRight(length)
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return text
        End Function
    End Class

End Namespace
