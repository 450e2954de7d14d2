' Defines the WCF service contract that clients use to call a remote RFID labels service. It has
' one operation, which takes a request message and returns a response message, and it is declared
' in two forms: a blocking call and a task-based call.
Namespace ServiceReference1
    
    <System.ServiceModel.ServiceContractAttribute(Namespace:="http://tempuri.org", ConfigurationName:="ServiceReference1.RFIDLabelsService"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface RFIDLabelsService
        
        ''' <summary>
        ''' Only this blocking form declares AifFault as a fault contract. Service faults of that
        ''' type therefore reach the caller as typed FaultException(Of AifFault) instances.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/RFIDLabelsService/getContainerLineRFIDSum", ReplyAction:="http://tempuri.org/RFIDLabelsService/getContainerLineRFIDSumResponse"),  _
         System.ServiceModel.FaultContractAttribute(GetType(AifFault), Action:="http://tempuri.org/RFIDLabelsService/getContainerLineRFIDSumAifFaultFault", Name:="AifFault", [Namespace]:="http://schemas.microsoft.com/dynamics/2008/01/documents/Fault")>  _
        Function getContainerLineRFIDSum(ByVal request As RFIDLabelsServiceGetContainerLineRFIDSumRequest) As RFIDLabelsServiceGetContainerLineRFIDSumResponse
        
        ''' <summary>
        ''' This form shares the blocking call's Action and ReplyAction, so both map to the same
        ''' operation on the wire.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/RFIDLabelsService/getContainerLineRFIDSum", ReplyAction:="http://tempuri.org/RFIDLabelsService/getContainerLineRFIDSumResponse")>  _
        Function getContainerLineRFIDSumAsync(ByVal request As RFIDLabelsServiceGetContainerLineRFIDSumRequest) As System.Threading.Tasks.Task(Of RFIDLabelsServiceGetContainerLineRFIDSumResponse)
    End Interface
    
End Namespace
