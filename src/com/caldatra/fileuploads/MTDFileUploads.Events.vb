Option Strict Off
Option Explicit On

' The delegates of the MTDFileUploads proxy events in MTDFileUploads.vb, in the form the proxy
' generator gives them.
Namespace com.caldatra.fileuploads
    
    ''' <summary>
    ''' Declares the completion-event delegate types, each taking the sender and the event data of a
    ''' finished asynchronous call. All but the last take the plain AsyncCompletedEventArgs, which
    ''' holds only Error, Cancelled and UserState and no return value, while
    ''' UserInformationCompletedEventHandler takes UserInformationCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FileUpload2010PatchCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' With the plain AsyncCompletedEventArgs there is no Result to read, so a failed or cancelled
    ''' call shows only through e.Error and e.Cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FileUpload2010Patch1CompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FileUpload2010Patch2CompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FileUpload2010PatchOnlyForEDXHUBCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FileUploadDDPCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FileUploadDDP1CompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' The underscore is part of the type name as it stands, and code attaching handlers must spell
    ''' it the same way.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FileUploadDDP_AppendCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' This is the only delegate here with a derived argument type, so its handler can reach that
    ''' type's members without a cast.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub UserInformationCompletedEventHandler(ByVal sender As Object, ByVal e As UserInformationCompletedEventArgs)
End Namespace
