''' <summary>
''' One entry of FrmUpload's clbDataAccordingVendor list: Name is shown, Value (position plus one)
''' is what DataListOfVendor stores.
''' </summary>
Public Class BindFileCreateType
    Public Property Name As String
    Public Property Value As Integer
End Class
