''' <summary>
''' The period dialog. The callers preset cdt1 and cdt2 and read them back once it closes: OK
''' stores the two dates chosen, Cancel (or Esc) leaves them as they were.
''' </summary>
Friend Class Dialog
    Inherits System.Windows.Forms.Form

    ''' <summary>Each time the dialog opens (the instance is reused), it shows cdt1 and cdt2.</summary>
    Private Sub Dialog_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            DTPicker1.Value = cdt1
            DTPicker2.Value = cdt2
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK_Button.Click
        cdt1 = DTPicker1.Value.Date
        cdt2 = DTPicker2.Value.Date
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
