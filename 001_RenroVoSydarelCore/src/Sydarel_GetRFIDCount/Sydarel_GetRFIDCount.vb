' Declares the delegate and event-argument constructor that report when an asynchronous
' GetRFIDCount call has completed.
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace Sydarel_GetRFIDCount
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub GetRFIDCountCompletedEventHandler(ByVal sender As Object, ByVal e As GetRFIDCountCompletedEventArgs)
    
    Partial Public Class GetRFIDCountCompletedEventArgs
        
        ''' <summary>
        ''' Stores the raw result array unchanged. The error, cancellation flag and caller state go
        ''' to the base constructor.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
    End Class
    
End Namespace
