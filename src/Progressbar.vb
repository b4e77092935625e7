''' <summary>
''' The progress window of the AIOCD export (clsConvert.OpenTableAIOCD_DtOleDbAll): the Wait
''' form, shown without blocking while the export runs.
''' </summary>
Module ModProgressbar

    ''' <summary>Opens the progress window over P_Owner (Nothing: none) with the values JK_ReSetProgressbar takes.</summary>
    Public Sub JK_ShowProgressbar(ByVal P_Title As String, ByVal P_Caption As String, ByVal P_Owner As Form, ByVal P_Max As Integer, ByVal P_Value As Integer, ByVal P_Message As String)
        JK_ReSetProgressbar(P_Title, P_Caption, P_Max, P_Value, P_Message, -1)
        Wait.Show(P_Owner)
        Wait.Refresh()
    End Sub

    ''' <summary>
    ''' Shows "title - caption" in the window's caption, the message on Command1, and P_Value of
    ''' P_Max on the bar; a P_Max of 0 (a query with no known end) makes the bar run without end.
    ''' The last argument is -1 in every call and changes nothing.
    ''' </summary>
    Public Sub JK_ReSetProgressbar(ByVal P_Title As String, ByVal P_Caption As String, ByVal P_Max As Integer, ByVal P_Value As Integer, ByVal P_Message As String, ByVal P_Flag As Integer)
        Wait.Text = P_Title & " - " & P_Caption
        Wait.Command1.Text = P_Message
        If P_Max > 0 Then
            Wait.ProgressBar1.Style = ProgressBarStyle.Blocks
            Wait.ProgressBar1.Maximum = P_Max
            Wait.ProgressBar1.Value = Math.Min(P_Value, P_Max)
        Else
            Wait.ProgressBar1.Style = ProgressBarStyle.Marquee
        End If
    End Sub

    Public Sub JK_CloseProgressbar()
        Wait.Close()
    End Sub

End Module
