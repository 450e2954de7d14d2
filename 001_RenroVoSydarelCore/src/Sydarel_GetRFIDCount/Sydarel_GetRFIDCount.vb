Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace Sydarel_GetRFIDCount
    
    ''' <summary>
    ''' Delegate type for the completion event of the asynchronous RFID count web-service request.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub GetRFIDCountCompletedEventHandler(ByVal sender As Object, ByVal e As GetRFIDCountCompletedEventArgs)
    
End Namespace
