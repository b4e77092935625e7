' Hands a finished asynchronous call's outcome to its handler: the base class keeps the error,
' cancel flag and user state, and Result yields the first stored value as a String.
Option Strict On
Option Explicit On


Namespace com.caldatra.fileuploads
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UserInformationCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so results is read only after
                ' success.
                Me.RaiseExceptionIfNecessary
                ' Needs a non-empty array whose first element is a String or Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
