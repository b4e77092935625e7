''' <summary>
''' The progress window of the exports, shown without blocking while they run: ProgressBar1
''' shows how far they are, Command1 what they are doing.
''' </summary>
Friend Class Wait
    Inherits System.Windows.Forms.Form
End Class
