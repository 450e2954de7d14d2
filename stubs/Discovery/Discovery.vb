' Stand-in for WCF Discovery (System.ServiceModel.Discovery), which is broken under Mono: a
' UdpDiscoveryEndpoint is refused by AddServiceEndpoint and an announcement endpoint breaks Open.
' These types let SvcMain's discovery lines run unchanged; nothing is announced, nothing answers
' probes and nothing is sent. The behavior takes the placeholder endpoints out again before the
' host builds its listeners, so the hosts open and close with their configured endpoints only.
Imports System.Collections.ObjectModel
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description

Namespace Global.System.ServiceModel.Discovery

    Public Class ServiceDiscoveryBehavior
        Implements IServiceBehavior

        Public ReadOnly Property AnnouncementEndpoints As New Collection(Of UdpAnnouncementEndpoint)

        Public Sub Validate(serviceDescription As ServiceDescription, serviceHostBase As ServiceHostBase) Implements IServiceBehavior.Validate
            For Each endpoint As ServiceEndpoint In serviceDescription.Endpoints.OfType(Of UdpDiscoveryEndpoint)().ToList()
                serviceDescription.Endpoints.Remove(endpoint)
            Next
        End Sub

        Public Sub AddBindingParameters(serviceDescription As ServiceDescription, serviceHostBase As ServiceHostBase, endpoints As Collection(Of ServiceEndpoint), bindingParameters As BindingParameterCollection) Implements IServiceBehavior.AddBindingParameters
        End Sub

        Public Sub ApplyDispatchBehavior(serviceDescription As ServiceDescription, serviceHostBase As ServiceHostBase) Implements IServiceBehavior.ApplyDispatchBehavior
        End Sub

    End Class

    Public Class UdpAnnouncementEndpoint
    End Class

    ''' <summary>
    ''' A placeholder endpoint. Its binding's namespace is the metadata-exchange bindings namespace,
    ''' for which Mono's AddServiceEndpoint skips the contract check.
    ''' </summary>
    Public Class UdpDiscoveryEndpoint
        Inherits ServiceEndpoint

        Public Sub New()
            MyBase.New(New ContractDescription("TargetService"),
                       New CustomBinding() With {.Namespace = "http://schemas.microsoft.com/ws/2005/02/mex/bindings"},
                       New EndpointAddress("urn:docs-oasis-open-org:ws-dd:ns:discovery:2009:01"))
        End Sub

    End Class

End Namespace
