''' <summary>
''' The company picker of the DBF exports: the callers fill List1 (several rows can be selected),
''' preselect rows, show it modally and read the selected rows once OK closes it.
''' </summary>
Friend Class CustomParty
    Inherits System.Windows.Forms.Form
End Class
