''' <summary>
''' Shown by CompFilesSh once a company is picked (FILE set): it opens the main window MDIForm1,
''' whose Load releases it (Form2 = Nothing).
''' </summary>
Friend Class Form2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once the form is on screen, not in Load: MDIForm1's Load disposes this form, which
    ''' must not happen while it is still being shown.
    ''' </summary>
    Private Sub Form2_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        Me.Hide()
        MDIForm1.Show()
    End Sub
End Class
