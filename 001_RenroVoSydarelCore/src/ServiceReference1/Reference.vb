' Message contracts and a WCF client for one remote operation that takes a call context and a
' container id and returns an integer. The request wrapper carries the context as a SOAP header
' and the id in the body, and the response wrapper carries a single integer.
' RFIDLabelsServiceClient sends typed requests straight to the ClientBase channel. Its
' loose-argument overloads build the request and then call through the interface, which lands back
' on the typed overloads. The synchronous loose overload turns a null reply or any exception into
' a negative sentinel and logs it. The async one hands faults and null results to the awaiting
' caller.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' The contract is wrapped, so the body member is serialized inside an element named by
    ''' WrapperName in the tempuri namespace; the service must expect that same wrapper name and
    ''' namespace.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(WrapperName:="RFIDLabelsServiceGetContainerLineRFIDSumRequest", WrapperNamespace:="http://tempuri.org", IsWrapped:=true),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class RFIDLabelsServiceGetContainerLineRFIDSumRequest
        
        ''' <summary>
        ''' Serialized as a message header in its own namespace, outside the wrapper element that
        ''' holds the body.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://schemas.microsoft.com/dynamics/2010/01/datacontracts")>  _
        Public CallContext As CallContext
        
        ''' <summary>
        ''' This is the only body member; Order 0 puts it first inside the wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org", Order:=0)>  _
        Public _containerId As String
        
        ''' <summary>
        ''' Leaves both fields Nothing; the loose-argument client overloads create the request this
        ''' way and then assign the fields one by one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal CallContext As CallContext, ByVal _containerId As String)
            MyBase.New
            Me.CallContext = CallContext
            Me._containerId = _containerId
        End Sub
    End Class
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="RFIDLabelsServiceGetContainerLineRFIDSumResponse", WrapperNamespace:="http://tempuri.org", IsWrapped:=true),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class RFIDLabelsServiceGetContainerLineRFIDSumResponse
        
        ''' <summary>
        ''' Single integer body member; the synchronous client overload reads it directly and sets
        ''' it to -2 itself when no object comes back.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org", Order:=0)>  _
        Public response As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal response As Integer)
            MyBase.New
            Me.response = response
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class RFIDLabelsServiceClient
        Inherits System.ServiceModel.ClientBase(Of RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsService)
        Implements RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsService
        
        ''' <summary>
        ''' Each constructor forwards to ClientBase, which takes the endpoint from configuration by
        ''' name or from the binding and address given.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Overloads Function getContainerLineRFIDSum(ByVal request As RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumRequest) As RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumResponse Implements RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsService.getContainerLineRFIDSum
            ' Sends the prebuilt request synchronously over the channel; unlike the loose-argument
            ' overload, any exception reaches the caller unchanged.
            Return MyBase.Channel.getContainerLineRFIDSum(request)
        End Function
        
        ''' <summary>
        ''' Returns the tag count, -2 when the channel returns no response object, and -3 when
        ''' anything in the Try throws, which is logged. That includes the logging call after a valid
        ''' answer. Callers must test for negatives before using the value as a count.
        ''' </summary>
        Public Overloads Function getContainerLineRFIDSum(ByVal CallContext As RenroVo.Sydarel.Core.ServiceReference1.CallContext, ByVal _containerId As String) As Integer
            Try
                Dim inValue As RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumRequest = New RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumRequest
                inValue.CallContext = CallContext
                inValue._containerId = _containerId
                ' The cast to the service interface dispatches to the request-typed overload that
                ' implements it, which forwards to the channel.
                Dim retVal As RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumResponse = CType(Me, RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsService).getContainerLineRFIDSum(inValue)
                ' A null reply gets a fresh response object holding -2, so the logging and return
                ' below run the same way as for a real answer.
                If (retVal Is Nothing) Then
                    retVal = New RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumResponse
                    retVal.response = -2
                End If
                RenleTro.Logger.AppLogger.LogMsg(RenleTro.Logger.LogLevel.Debug, "response: {0}", retVal.response.ToString())
                Return retVal.response
            Catch ex As Exception
                ' Only the exception message is logged. A timeout, for example, yields one Error
                ' entry and a return of -3.
                RenleTro.Logger.AppLogger.LogMsg(RenleTro.Logger.LogLevel.Error, "getContainerLineRFIDSum: {0}", ex.Message)
                Return -3
            End Try
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Overloads Function getContainerLineRFIDSumAsync(ByVal request As RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumRequest) As System.Threading.Tasks.Task(Of RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumResponse) Implements RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsService.getContainerLineRFIDSumAsync
            ' Returns the channel's task as is; faults surface when the task is awaited rather
            ' than as sentinel values.
            Return MyBase.Channel.getContainerLineRFIDSumAsync(request)
        End Function
        
        ''' <summary>
        ''' There is no Try, null check or logging here, so a fault or a Nothing response reaches
        ''' whoever awaits the task.
        ''' </summary>
        Public Overloads Function getContainerLineRFIDSumAsync(ByVal CallContext As RenroVo.Sydarel.Core.ServiceReference1.CallContext, ByVal _containerId As String) As System.Threading.Tasks.Task(Of RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumResponse)
            Dim inValue As RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumRequest = New RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsServiceGetContainerLineRFIDSumRequest
            inValue.CallContext = CallContext
            inValue._containerId = _containerId
            ' Goes through the interface cast, which reaches the request-typed async overload
            ' above.
            Return CType(Me, RenroVo.Sydarel.Core.ServiceReference1.RFIDLabelsService).getContainerLineRFIDSumAsync(inValue)
        End Function
    End Class
End Namespace
