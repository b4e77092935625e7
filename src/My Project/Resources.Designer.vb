Option Strict On
Option Explicit On

Namespace My.Resources

    Friend Module Resources

        ''' <summary>
        ''' MDIForm1's background picture. The logo itself is not part of the source, so this is a
        ''' blank placeholder image.
        ''' </summary>
        Friend ReadOnly Property pms_logo3() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(1, 1)
            End Get
        End Property
    End Module
End Namespace
