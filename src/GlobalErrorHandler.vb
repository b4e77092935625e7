''' <summary>
''' Writes the exceptions that no code of the program catches to the program's log
''' (OPERATION\PMSPATCH\PmsPatchLog.txt), the way clsPmsErrorLog writes its entries.
''' </summary>
Module GlobalErrorHandler
    Private handlersAdded As Boolean = False

    ''' <summary>
    ''' CompFilesSh calls this on Load and on every Activated, so the handlers are added once.
    ''' </summary>
    Public Sub InitGlobalErrorHandler()
        If handlersAdded Then Exit Sub
        handlersAdded = True
        AddHandler Application.ThreadException, Sub(sender, e) LogMessage(e.Exception.ToString, "ThreadException", "PmsPatch")
        AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(sender, e) LogMessage(e.ExceptionObject.ToString, "UnhandledException", "PmsPatch")
    End Sub

    Public Sub LogMessage(ByVal detail As String, ByVal stage As String, ByVal source As String)
        Call New clsPmsErrorLog().LogMessage(detail, stage, source)
    End Sub
End Module
